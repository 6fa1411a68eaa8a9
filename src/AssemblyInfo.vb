Imports System.Runtime.CompilerServices

' The test project (tests/RalraLio.Tests) and the SunatService stand-in (stubs/SunatService, which
' runs the program's own builder, signer and SOAP client) reach the program's modules, which are Friend.
<Assembly: InternalsVisibleTo("RalraLio.Tests")>
<Assembly: InternalsVisibleTo("SunatService")>
