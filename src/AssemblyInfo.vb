Imports System.Runtime.CompilerServices

' The test project (tests/RalraLio.Tests) reaches the program's modules, which are Friend.
<Assembly: InternalsVisibleTo("RalraLio.Tests")>
