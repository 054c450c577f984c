' Exports through CreatePlugin and ExportData, answering the questions and the dialog as a host's user would.
Public Class ExportTests
    Implements ISAFCallback, IDisposable

    ''' <summary>
    ''' The folder gets a unique name but is not created here, so a declined export can be checked
    ''' by its absence.
    ''' </summary>
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' GetTempFileName creates the file; the constructor fills it, and SAFFile 101 points to it.
    ''' SAFFile 102 points to the same name plus ".gone", which never exists.
    ''' </summary>
    Private ReadOnly Linked As String = Path.GetTempFileName()
    Private ReadOnly Messages As New List(Of String)
    ''' <summary>
    ''' Each question dequeues one answer, so a test that is asked more questions than it queued
    ''' fails with an InvalidOperationException.
    ''' </summary>
    Private ReadOnly Answers As New Queue(Of Boolean)
    ''' <summary>
    ''' xUnit builds a new instance for each test, but within one test every Export call adds the
    ''' template again, and all entries are applied in order.
    ''' </summary>
    Private ReadOnly DialogValues As New List(Of KeyValuePair(Of String, Object))
    Private DialogOK As Boolean = True

    Public Sub Notify(callerID As Integer, eNotify As enuSAFNotifies, sMessage As String, vParam As Object, ByRef Result As Boolean) Implements ISAFCallback.Notify
        Messages.Add(sMessage)
        If eNotify = enuSAFNotifies.safNotifyQuestion Then Result = Answers.Dequeue()
        If eNotify <> enuSAFNotifies.safNotifyParams Then Return
        For Each Control In DialogValues
            ' vParam is late bound here. Setting the value and then notifying the dialog's own
            ' callback imitates a user editing the field; the passed False discards any changed
            ' flag.
            ParamsValue(vParam, Control.Key, "Value") = Control.Value
            ParamsValue(vParam, "Callback").Notify(0, enuSAFNotifies.safNotifyParamChanged, Control.Key, vParam, False)
        Next
        Result = DialogOK
    End Sub

    Private Function Export(Template As String, ParamArray IDs() As Integer) As Boolean
        Dim Connect As New SAFHost.SAFConnect()
        ' These are three invoices. Invoices 1 and 2 share company 7, and invoice 3 has only a
        ' number. Each invoice has one comment leading to a file: stored data, an existing linked
        ' file or a missing linked file.
        For Each Line In {"PDInvoice;ID=1;DOCNO=A-1;DOCDATE=2026-03-05;SUM=12.5;GRCompany=7", "PDInvoice;ID=2;DOCNO=A-2;DOCDATE=2026-03-06;SUM=3;GRCompany=7",
                          "PDInvoice;ID=3;DOCNO=A-3", "GRCompany;ID=7;Name=Foo/Bar",
                          "GRComment;ID=10;PDInvoice=1;SAFFile=100", "GRComment;ID=11;PDInvoice=2;SAFFile=101", "GRComment;ID=12;PDInvoice=3;SAFFile=102",
                          "SAFFile;ID=100;Name=scan.pdf;Data=stored", "SAFFile;ID=101;Name=photo.txt;FileName=" & Linked, "SAFFile;ID=102;Name=gone.txt;FileName=" & Linked & ".gone"}
            Connect.AddRecord(Line)
        Next
        ' The invariant culture keeps the formatted dates and sums independent of the machine.
        Globalization.CultureInfo.CurrentCulture = Globalization.CultureInfo.InvariantCulture
        DialogValues.Add(New KeyValuePair(Of String, Object)("FileNameTemplate", Template))
        Dim Plugin As ISAFPluginNET = New DefaultPlugin()
        Dim Exp As ISAFImportExportNET = Plugin.CreatePlugin("FileExp")
        Exp.Callback = Me
        Return Exp.ExportData(Connect, Connect.Parent.InitObject("PDInvoice", "", "", "", SAFRecordSetType.safRecordSetTypeDynaset), IDs, Folder)
    End Function

    Private Function Exported() As String()
        Return Directory.GetFiles(Folder).Select(Function(F) Path.GetFileName(F) & "=" & File.ReadAllText(F)).Order().ToArray()
    End Function

    Public Sub New()
        File.WriteAllText(Linked, "linked")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Directory.Exists(Folder) Then Directory.Delete(Folder, True)
        File.Delete(Linked)
    End Sub

    <Fact>
    Public Sub ExportNamesFilesByTheTemplate()
        Answers.Enqueue(True)
        ' Fields of linked records are reached with dots, and literals are quoted. In the expected
        ' names the slash in "Foo/Bar" becomes "_", the date parts are joined by "_", and SUM 12.5
        ' and 3 become "12.50" and "3.00".
        Assert.True(Export("DOCNO + '_' + GRCompany.Name + '_' + DOCDATE + '_' + SUM + '_' + SAFFile.Name", 1, 2))
        Assert.Equal({"A-1_Foo_Bar_03_05_2026_12.50_scan.pdf=stored", "A-2_Foo_Bar_03_06_2026_3.00_photo.txt=linked"}, Exported())
        Assert.Equal("Data export finished" & vbCrLf & "Exported 2 file(s)", Messages.Last())
    End Sub

    <Fact>
    Public Sub QuestionsDecideWhatIsWritten()
        ' The first declined answer stops the export before the folder is created.
        Answers.Enqueue(False)
        Assert.False(Export("SAFFile.Name", 1))
        Assert.False(Directory.Exists(Folder))
        Answers.Enqueue(True)
        Assert.True(Export("SAFFile.Name", 1))
        File.WriteAllText(Path.Combine(Folder, "scan.pdf"), "old")
        ' With scan.pdf present, declining here makes the export of invoice 2 return False, and
        ' photo.txt is never written.
        Answers.Enqueue(False)
        Assert.False(Export("SAFFile.Name", 2))
        Answers.Enqueue(True)
        ' The second answer declines overwriting the existing scan.pdf, which leaves nothing to
        ' export, yet the export still returns True.
        Answers.Enqueue(False)
        Assert.True(Export("SAFFile.Name", 1))
        Assert.Equal("No files to export", Messages.Last())
        Answers.Enqueue(True)
        ' A cancelled dialog makes the export fail even after a positive answer, so at the end
        ' only the hand-written scan.pdf remains.
        DialogOK = False
        Assert.False(Export("SAFFile.Name", 2))
        Assert.Equal({"scan.pdf=old"}, Exported())
    End Sub

    <Fact>
    Public Sub MissingLinkedFileIsListed()
        Answers.Enqueue(True)
        Assert.True(Export("SAFFile.Name", 3))
        ' The list of missing physical files is the second-to-last message, and the no-files
        ' notice follows it.
        Assert.Equal("Physical files not found, cannot copy to destination folder:" & vbCrLf & Linked & ".gone", Messages(Messages.Count - 2))
        Assert.Equal("No files to export", Messages.Last())
    End Sub

    <Fact>
    Public Sub DialogKeepsOneKindOfFiles()
        ' With both options set to 0 in this order, only the linked file of invoice 2 is exported.
        DialogValues.Add(New KeyValuePair(Of String, Object)("IncludeBaseFiles", 0))
        DialogValues.Add(New KeyValuePair(Of String, Object)("IncludeOSFiles", 0))
        Answers.Enqueue(True)
        Assert.True(Export("SAFFile.Name", 1, 2))
        Assert.Equal({"photo.txt=linked"}, Exported())
    End Sub

    <Fact>
    Public Sub ScriptPartNamesEveryFile()
        Answers.Enqueue(True)
        ' The function call is evaluated for each file, giving "X" in both names.
        Assert.True(Export("UCase('x') + '_' + SAFFile.Name", 1, 2))
        Assert.Equal({"X_photo.txt=linked", "X_scan.pdf=stored"}, Exported())
    End Sub

End Class
