' gSAFLanguage is global: no test runs beside another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' xUnit builds a new instance, and so a new DefaultPlugin, for each test.
''' </summary>
Public Class PluginTests

    Private ReadOnly Plugin As ISAFPluginNET = New DefaultPlugin()

    <Fact>
    Public Sub PluginTypesRegistersTheFileExport()
        Dim PTI As IPluginTypeInfoNET = Plugin.PluginTypes().Single()
        Assert.Equal("SAFFileExpNET.FileExp", PTI.ClassName)
        Assert.Equal("SAFFileExp.FileExp", PTI.ClassToReplace)
        Assert.Equal(SAFPluginTypeEnum.PT_IMPORT_EXPORT, PTI.PluginType)
        ' Assert.Equal compares the set with the array as sequences, so the set's enumeration
        ' order is checked as well.
        Assert.Equal({"PDInvoice", "GDocument", "GDDPurchase", "GRArticle", "GRCompany", "EREMployee", "WRPerson", "ERPerson"}, PTI.SupportedSAFTypes)
        Assert.Equal(3, PTI.Description.Count)
        Assert.Equal("SAF failide eksport", PTI.Description(SAFLanguageEnum.SAFLANG_EST))
        ' The Russian description holds the English text.
        Assert.Equal("SAF files export", PTI.Description(SAFLanguageEnum.SAFLANG_RUS))
    End Sub

    <Theory>
    <InlineData("FileExp", SAFLanguageEnum.SAFLANG_EST, "SAF failide eksport")>
    <InlineData("fileexp", SAFLanguageEnum.SAFLANG_EMPTY, "SAF files export")>
    Public Sub CreatePluginMakesFileExpInTheLanguage(Name As String, Language As SAFLanguageEnum, Title As String)
        Dim Exp As ISAFImportExportNET = Plugin.CreatePlugin(Name, Language)
        Assert.Equal("FileExp", Exp.GetType().Name)
        Assert.Equal(Title, CStr(ParamsValue(Exp.Properties, "DialogTitle")))
        Assert.True(CBool(ParamsValue(Exp.Properties, "AskFolder")))
        Assert.Equal("{00000000-0000-0000-0000-000000000000}", Exp.GetSAXKey())
    End Sub

    <Fact>
    Public Sub CreatePluginGivesNothingForAnotherName()
        ' Any name other than the file export gives Nothing rather than throwing.
        Assert.Null(Plugin.CreatePlugin("FileImp"))
    End Sub

    <Fact>
    Public Sub SStrFillsInTheParams()
        ' SStr reads the language set by the last CreatePlugin, so this call must come before the
        ' checks.
        Plugin.CreatePlugin("FileExp", SAFLanguageEnum.SAFLANG_ENG)
        Assert.Equal("File a.txt already exists. Overwrite?", UIStrings.SStr(UIStrings.safStrings.str_OverwriteFile, "a.txt"))
        ' An argument with no placeholder to fill is appended to the end of the text.
        Assert.Equal("No files to exportX", UIStrings.SStr(UIStrings.safStrings.str_NoData, "X"))
        ' A missing second argument leaves DocID empty.
        Assert.Equal("File export error." & vbCrLf & "Filepath:'p'" & vbCrLf & "DocID:", UIStrings.SStr(UIStrings.safStrings.str_FileExpError, "p"))
        Assert.Equal("", UIStrings.SStr(UIStrings.safStrings.str_First))
        Assert.Equal("", UIStrings.SStr(UIStrings.safStrings.str_Last))
        Plugin.CreatePlugin("FileExp", SAFLanguageEnum.SAFLANG_RUS)
        ' The Russian strings checked here give the English text.
        Assert.Equal("No files to export", UIStrings.SStr(UIStrings.safStrings.str_NoData))
    End Sub

End Class
