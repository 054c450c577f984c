' The start: plays the host program's part, loading the plug-in and running the export from the console.
Module Program

    ' Messages are printed; questions and the dialog's values are read from standard input.
    Private Class ConsoleCallback
        Implements ISAFCallback

        ''' <summary>
        ''' For a question, Result is True only when the answer starts with y or Y (for example,
        ''' "Yes" gives True and an empty line gives False); other kinds of message are only
        ''' printed. For a dialog, vParam is taken as the dialog's ISAFParams, and each entry whose
        ''' value is itself a parameter set is treated as one control.
        ''' </summary>
        Public Sub Notify(callerID As Integer, eNotify As enuSAFNotifies, sMessage As String, vParam As Object, ByRef Result As Boolean) Implements ISAFCallback.Notify
            Console.WriteLine(sMessage)
            If eNotify = enuSAFNotifies.safNotifyQuestion Then Result = LCase(ReadAnswer()) Like "y*"
            If eNotify <> enuSAFNotifies.safNotifyParams Then Return
            Dim Dialog As ISAFParams = vParam, Changed As Boolean
            ' The control names are taken once, so the same controls are asked and relisted in the
            ' same order while their values change.
            Dim Controls As List(Of String) = Dialog.Names.Where(Function(N) TypeOf Dialog(N) Is ISAFParams).ToList()
            For Each Name As String In Controls
                Console.Write(ParamsValue(Dialog, Name, "Caption") & " [" & ParamsValue(Dialog, Name, "Value") & "]: ")
                Dim Line As String = ReadAnswer()
                ' An empty line keeps the shown value and sends no change notice.
                If Line = "" Then Continue For
                ParamsValue(Dialog, Name, "Value") = Line
                ' Changed is ByRef and is reset on each pass, so a change reported for an earlier
                ' control does not reprint the list for this one.
                Changed = False
                ' The dialog must carry its own callback under "Callback"; if that value is not an
                ' ISAFCallback, the cast fails and the whole Notify throws.
                CType(Dialog("Callback"), ISAFCallback).Notify(0, enuSAFNotifies.safNotifyParamChanged, Name, Dialog, Changed)
                If Changed Then
                    For Each Control As String In Controls
                        Console.WriteLine("  " & ParamsValue(Dialog, Control, "Caption") & " = " & ParamsValue(Dialog, Control, "Value"))
                    Next
                End If
            Next
            ' There is no way to cancel the dialog from the console: it always counts as accepted.
            Result = True
        End Sub
    End Class

    ' Reads one line; piped input is echoed, so that the transcript reads as typed.
    Private Function ReadAnswer() As String
        Dim Line As String = Console.ReadLine()
        If Console.IsInputRedirected Then Console.WriteLine(Line)
        Return Line
    End Function

    ''' <summary>
    ''' Returns 2 for too few arguments and 1 for an unsupported type or a failed export. It returns
    ''' 0 only when both SetOptions and ExportData succeed.
    ''' </summary>
    Function Main(Args() As String) As Integer
        If Args.Length < 3 Then
            Console.WriteLine("Usage: <data file> <SAF type> <IDs, comma-separated> [ENG|EST|RUS]")
            Return 2
        End If
        Dim Connect As New SAFHost.SAFConnect()
        Connect.Load(Args(0))
        ' The name is matched ignoring case after the prefix is added, so "est" gives SAFLANG_EST;
        ' an unknown name throws.
        Dim Language As SAFLanguageEnum = If(Args.Length > 3, [Enum].Parse(Of SAFLanguageEnum)("SAFLANG_" & Args(3), True), SAFLanguageEnum.SAFLANG_ENG)
        Dim Plugin As ISAFPluginNET = New Mellaria.SAF.SAFFileExpNET.DefaultPlugin()
        Dim Supported As Boolean = False
        For Each PTI As IPluginTypeInfoNET In Plugin.PluginTypes()
            ' The Description dictionary's indexer throws if the type has no text for the chosen
            ' language.
            Console.WriteLine(PTI.ClassName & " (replaces " & PTI.ClassToReplace & "): " & PTI.Description(Language) & "; " & String.Join(", ", PTI.SupportedSAFTypes))
            Supported = Supported OrElse PTI.SupportedSAFTypes.Contains(Args(1))
        Next
        If Not Supported Then
            Console.WriteLine(Args(1) & " is not among the supported SAF types.")
            Return 1
        End If

        Dim Exp As ISAFImportExportNET = Plugin.CreatePlugin("FileExp", Language)
        Exp.Callback = New ConsoleCallback()
        ' The dialog title serves as the prompt, and the line typed after it becomes the target
        ' folder.
        Console.WriteLine(ParamsValue(Exp.Properties, "DialogTitle") & ":")
        Dim Folder As String = ReadAnswer()
        ' An empty filter selects every record of the type; which records are exported is decided
        ' by the IDs passed beside it.
        Dim Records As ISAFObject = Connect.Parent.InitObject(Args(1), "", "", "", SAFRecordSetType.safRecordSetTypeDynaset)
        ' Each piece goes through Integer.Parse, so "1, 2" works but "1,,2" throws.
        Dim IDs() As Integer = Args(2).Split(","c).Select(AddressOf Integer.Parse).ToArray()
        ' Because of AndAlso, ExportData runs only when SetOptions returns True.
        Return If(Exp.SetOptions(Records, IDs) AndAlso Exp.ExportData(Connect, Records, IDs, Folder), 0, 1)
    End Function

End Module
