Imports System.IO

''' <summary>
''' Shared values of the electronic documents (file names and folders of the XML being built,
''' signed and sent to SUNAT, data of the issuing company read while building it) and the
''' name spaces of the program (password of the service account nanouser).
''' </summary>
Public Class ConstantesDE

    Public Class Formatos
        ' Name of the document being built, e.g. "20123456789-01-F001-0000045.xml".
        Public Shared DocumentoElectronico As String = ""
        ' Unsigned XML (inbox folder + name) and signed XML (document folder + name).
        Public Shared xmlFilename As String = ""
        Public Shared xmlSignedFilename As String = ""
        ' Identity document type of the issuing company (catalogue 06: 6 = RUC).
        Public Shared TDocEmpresa As String = "6"
        ' Dispatch guide referenced by the invoice being built ("" = none) and its type code.
        Public Shared GuiaDato As String = ""
        Public Shared GuiaCode As String = ""
        ' Ubigeo of the issuing company, read by the builders.
        Public Shared Region As String = ""
        Public Shared Provincia As String = ""
        Public Shared DistEmpresa As String = ""

        ''' <summary>Folder of the unsigned XML; ends with the separator and exists.</summary>
        Public Shared ReadOnly Property RutaSunatInbox As String
            Get
                Return Carpeta("SunatInbox")
            End Get
        End Property

        ''' <summary>Folder where replies found in a SUNAT zip are moved; ends with the separator and exists.</summary>
        Public Shared ReadOnly Property RutaSunatDraft As String
            Get
                Return Carpeta("SunatDraft")
            End Get
        End Property

        Private Shared Function Carpeta(nombre As String) As String
            Dim ruta As String = Path.Combine(My.Application.Info.DirectoryPath, nombre)
            If Not Directory.Exists(ruta) Then Directory.CreateDirectory(ruta)
            Return ruta & Path.DirectorySeparatorChar
        End Function
    End Class

    Public Class EspacioNombres
        ' Password of the service account nanouser (db/accounts.sql creates the account with it).
        Public Const PassowrdRoot As String = "Nan0#Svc.2024"
    End Class

End Class
