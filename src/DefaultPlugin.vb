' Offers the host one import/export plugin type: PluginTypes describes it, and CreatePlugin builds
' it by name and sets the shared gSAFLanguage global. The constructor runs LoadSAFStrings before
' either interface call.
Option Compare Text

Imports Mellaria.SAF.SAFPluginNET

<System.Runtime.InteropServices.ProgId("DefaultPlugin_NET.DefaultPlugin")> _
Public Class DefaultPlugin
    Implements ISAFPluginNET

    Private Sub Class_Initialize_Renamed()

        LoadSAFStrings()

    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Private Function CreatePlugin(ByVal Name As String, Optional ByVal Language As SAFTypeLibNET.SAFLanguageEnum = SAFTypeLibNET.SAFLanguageEnum.SAFLANG_ENG) As ISAFImportExportNET Implements ISAFPluginNET.CreatePlugin
        Dim Result As ISAFImportExportNET = Nothing
        ' An empty language falls back to English. Any other value is stored unchanged, so the
        ' latest CreatePlugin call sets the language for all later readers of the global.
        If (Language = SAFTypeLibNET.SAFLanguageEnum.SAFLANG_EMPTY) Then
            gSAFLanguage = SAFTypeLibNET.SAFLanguageEnum.SAFLANG_ENG
        Else
            gSAFLanguage = Language
        End If
        ' Under Option Compare Text, "fileexp" also matches "FileExp". Any other name returns
        ' Nothing.
        Select Case Name
        Case "FileExp"
            Result = New FileExp()
        End Select

        Return Result
    End Function

    Private Function PluginTypes() As HashSet(Of IPluginTypeInfoNET) Implements ISAFPluginNET.PluginTypes
        Dim Result As New HashSet(Of IPluginTypeInfoNET)

        Dim PTI As IPluginTypeInfoNET = Nothing

        PTI = New PluginTypeInfoNET()
        With PTI
            .ClassToReplace = "SAFFileExp.FileExp"
            .ClassName = "SAFFileExpNET.FileExp"
            .PluginType = SAFTypeLibNET.SAFPluginTypeEnum.PT_IMPORT_EXPORT
            .SupportedSAFTypes = New HashSet(Of String) From {"PDInvoice", "GDocument", "GDDPurchase", "GRArticle", "GRCompany", "EREMployee", "WRPerson", "ERPerson"}
            .Description = New Dictionary(Of SAFTypeLibNET.SAFLanguageEnum, String)
            .Description.Add(SAFTypeLibNET.SAFLanguageEnum.SAFLANG_ENG, "SAF files export")
            .Description.Add(SAFTypeLibNET.SAFLanguageEnum.SAFLANG_EST, "SAF failide eksport")
            .Description.Add(SAFTypeLibNET.SAFLanguageEnum.SAFLANG_RUS, "SAF files export")
        End With
        ' The returned set always holds exactly one entry.
        Result.Add(PTI)

        Return Result
    End Function
End Class
