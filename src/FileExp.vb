Option Compare Text

Imports System.Runtime.InteropServices
Imports Mellaria.SAF.VB6Helper.VB6Helper
Imports Mellaria.SAF.ServFunctions.SAFServFunctions
Imports WinWrap.Basic


<ProgId("FileExp_NET.FileExp")>
Public Class FileExp
    Implements SAFPluginNET.ISAFImportExportNET

    ''' <summary>
    ''' Host callback through which ExportData sends every question, progress, message and error
    ''' notice; it is only set by the write-only Callback property, so that must happen before
    ''' ExportData runs.
    ''' </summary>
    Private mCallback As SAFTypeLibNET.ISAFCallback
    Private mProperties As SAFParamsTypeLib.ISAFParams
    ''' <summary>
    ''' Stored at the start of ExportData; GetExplanation and GetExplanation2 open records and
    ''' parameter objects through its Parent, so they can only work during an export.
    ''' </summary>
    Private mSAFConnect As SAFTypeLibNET.ISAFConnect
    ''' <summary>
    ''' Declared WithEvents so the proxy's NotifyNet events reach mCB_Notify; a new proxy is made on
    ''' each export and handed to the options dialog as its "Callback".
    ''' </summary>
    WithEvents mCB As ScriptProxy.SAFCBProxy
    Private mSAFObj As SAFTypeLibNET.ISAFObject 'SAF Object to be exported
    ''' <summary>
    ''' Collects the paths of linked files that were not found, one per line, during one export; it
    ''' is cleared at the start of ExportData and shown once at the end.
    ''' </summary>
    Private mErrText As String
    ''' <summary>
    ''' Short date pattern of the culture current when ExportData starts; GetExplanation uses it for
    ''' date fields unless the caller asks for the compact form.
    ''' </summary>
    Private SystemDateFormat As String
    ''' <summary>
    ''' Returned by GetSAXKey only when inExe is True, and then used as the script engine secret in
    ''' GetExplanation2.
    ''' </summary>
    Friend Const SAXKey = "{11111111-1111-1111-1111-111111111111}"

    'Whether the object is running in Standalone Exe/SAFOLE32 mode - default to False
    Private inExe As Boolean

    'The ID of the Comment to be exported, if any
    Private mCommentID As Integer
    ''' <summary>
    ''' Extension of the current file's stored Name without its dot (a Name ending ".pdf" gives
    ''' "pdf"); ExportData appends it to the target and GetExplanation strips it from name fields so
    ''' it is not doubled.
    ''' </summary>
    Private mExtension As String

    Property IsNETPlugin As Boolean Implements SAFPluginNET.ISAFImportExportNET.IsNETPlugin

    Property Mode() As String Implements SAFPluginNET.ISAFImportExportNET.Mode

    ''' <summary>
    ''' Write-only: the plugin never hands the host's callback back out.
    ''' </summary>
    Private WriteOnly Property Callback() As SAFTypeLibNET.ISAFCallback Implements SAFPluginNET.ISAFImportExportNET.Callback
        Set(ByVal Value As SAFTypeLibNET.ISAFCallback)
            mCallback = Value
        End Set
    End Property

    Private Property Properties() As SAFParamsTypeLib.ISAFParams Implements SAFPluginNET.ISAFImportExportNET.Properties
        Get
            Properties = mProperties
        End Get
        Set(ByVal Value As SAFParamsTypeLib.ISAFParams)
            mProperties = Value
        End Set
    End Property

    ''' <summary>
    ''' Seeds the default Properties with an empty file mask, AskFolder set to True and the export
    ''' dialog title; ExportData then treats its FileName argument as the chosen folder.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        'Initialize Properties object
        mProperties = CreateParams()
        ParamsValue(mProperties, "FileMask") = ""
        ParamsValue(mProperties, "AskFolder") = True
        ParamsValue(mProperties, "DialogTitle") = UIStrings.SStr(UIStrings.safStrings.str_SAFFileExport)
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Terminate_Renamed()
        'Cleanup and remove Properties object from memory,
        'but do not encode changed Properties here -
        'OLE Server has unloaded this object and it has no way of
        'determining if the properties changed. It has already
        'called EncodeProperties and saved them if it needed to
        mProperties = Nothing
    End Sub

    ''' <summary>
    ''' Takes no options; always reports success.
    ''' </summary>
    Private Overloads Function SetOptions(SAFObject As SAFTypeLibNET.ISAFObject, Selection As Object) As Boolean Implements SAFPluginNET.ISAFImportExportNET.SetOptions
        SetOptions = True 'Default
    End Function

    ''' <summary>
    ''' Builds text from a template in Params("Explanation") made of parts joined by "+". A part in
    ''' single quotes is copied as literal text, a dotted part reads the field after its last dot
    ''' from the object before it, and a part without a dot is a field of the record itself.
    ''' Example: "SAFFile.Name+'_'+DOCNO" gives the file name without extension, "_", then the DOCNO
    ''' value. The result comes back with all single quotes removed.
    ''' </summary>
    Private Function GetExplanation(ByRef Params As SAFParamsTypeLib.ISAFParams) As String
        Dim p As Integer, J As Integer
        Dim Dot As Integer, intPos As Integer
        Dim SaveString As String, Explanation As String
        Dim id As Integer
        Dim MDoc As SAFTypeLibNET.ISAFObject
        Dim NewParams As SAFParamsTypeLib.ISAFParams
        Dim Fld As Object
        Dim R_Obj As SAFTypeLibNET.ISAFObject
        Dim objc As SAFTypeLibNET.ISAFObject
        Dim OutFld As String
        Dim GRComment As SAFTypeLibNET.ISAFObject


        Explanation = ""
        ' Split replaces this array, so the bound of 20 does not limit the number of parts.
        Dim ExplArr(20) As String

        GRComment = Nothing
        SaveString = ""
        OutFld = ""
        ' Until the loop switches to Resume Next, any error jumps to the end before the result is
        ' assigned, so the function returns Nothing rather than partial text.
        On Error GoTo GetExplanationEnd

        Explanation = CType(ParamsValue(Params, "Explanation"), String)
        id = CType(ParamsValue(Params, "ID"), Integer)


        If Explanation = "" Then
            GetExplanation = ""
            GoTo GetExplanationEnd
        End If

        ' Splitting is done before quotes are looked at, so a "+" inside a quoted literal also
        ' splits it, and neither half is then treated as a literal.
        ExplArr = Split(Explanation, "+")
        MDoc = CType(ParamsValue(Params, "DocObj"), SAFTypeLibNET.ISAFObject)
        ' We get the record from the database rather than the R_obj
        J = UBound(ExplArr)
        ' ExportData sets mCommentID to the comment being exported; when it is nonzero, parts
        ' starting with SAFFile are read from that comment record, reopened by its ID.
        If mCommentID Then
            GRComment = mSAFConnect.Parent.InitObject("GRComment", "", "ID=" & mCommentID, "", SAFTypeLibNET.SAFRecordSetType.safRecordSetTypeDynaset)
        End If
        ' Reopens the document record by type and ID so field values come from the database.
        R_Obj = mSAFConnect.Parent.InitObject(MDoc.SAFType, "", "ID=" & id, "", SAFTypeLibNET.SAFRecordSetType.safRecordSetTypeDynaset)

        For p = 0 To J
            ExplArr(p) = Trim(ExplArr(p))
            If ExplArr(p) <> "" Then
                ' Mid with Math.Max keeps the length from going negative: "'-'" gives "-", and a
                ' lone "'" counts as quoted at both ends and gives nothing.
                If Left(ExplArr(p), 1) = "'" AndAlso Right(ExplArr(p), 1) = "'" Then
                    'We have a string hardcoded
                    SaveString = SaveString & Mid(ExplArr(p), 2, Math.Max(Len(ExplArr(p)) - 2, 0))
                Else
                    If InStr(1, ExplArr(p), ".", CompareMethod.Binary) > 0 Then
                        Dot = 1
                        ' Walks forward to the last dot: for "A.B.C" the dots are found at 2 and
                        ' 4, so intPos is 4, the object path is "A.B" and OutFld is "C".
                        While (InStr(Dot, ExplArr(p), ".", CompareMethod.Binary) > 0)
                            intPos = InStr(Dot, ExplArr(p), ".", CompareMethod.Binary)
                            Dot = intPos + 1
                        End While
                        ' Under Option Compare Text this check ignores case, so "saffile.Name" is
                        ' also read from the comment record.
                        If (mCommentID <> 0 AndAlso Left(ExplArr(p), 7) = "SAFFile") Then
                            objc = GRComment.Field(Mid(ExplArr(p), 1, intPos - 1))
                        Else
                            objc = R_Obj.Field(Mid(ExplArr(p), 1, intPos - 1))
                        End If
                        OutFld = Mid(ExplArr(p), Dot)
                    Else
                        objc = R_Obj
                        OutFld = ExplArr(p)
                    End If

                    ' Resume Next lets a failed field lookup set Err instead of ending the
                    ' function, so the script fallback below can run.
                    On Error Resume Next
                    ' A missing object ends the function without a result, so the whole name is
                    ' Nothing, not the text built so far.
                    If objc Is Nothing Then GoTo GetExplanationEnd
                    Fld = objc.Field(OutFld)
                    ' An unknown field name is passed to GetExplanation2 as a script expression
                    ' against the document; if the script does not compile, Params keep OutFld and
                    ' that raw text is appended.
                    If Err.Number <> 0 Or IsNothing(Fld) Then
                        NewParams = mSAFConnect.Parent.newISAFParams()
                        ParamsValue(NewParams, "DocObj") = MDoc
                        ParamsValue(NewParams, "Explanation") = OutFld

                        GetExplanation2(NewParams)
                        Fld = ParamsValue(NewParams, "Explanation")
                        SaveString = SaveString & CType(Fld, String)
                        NewParams = Nothing
                    Else
                        ' Strips the extension from the file name so ExportData does not add it
                        ' twice: Name "report.pdf" with mExtension "pdf" gives "report". The
                        ' comparison ignores case under Option Compare Text.
                        If (ExplArr(p) = "SAFFile.Name" Or ExplArr(p) = "SAFFile.FileName") AndAlso Right(CType(Fld, String), Len(mExtension) + 1) = "." & mExtension Then
                            Fld = Left(CType(Fld, String), Len(CType(Fld, String)) - Len(mExtension) - 1)
                        End If
                        ' With IsNotCommentDate set, a date is written as two-digit day, two-digit
                        ' month and the last two digits of the year, with no separators. Otherwise
                        ' only values later than the literal below are written, in the system
                        ' short date form; earlier ones add nothing.
                        If objc.Fields(OutFld).FType = SAFTypeLibNET.SAFDataType.safDataTypeDate Then
                            If CType(ParamsValue(Params, "IsNotCommentDate"), Boolean) = True Then
                                SaveString = SaveString & Vb6Format(Day(Fld), "00") & Vb6Format(Month(Fld), "00") & Right(CType(Year(Fld), String), 2)
                            Else
                                If IsDate(Fld) Then
                                    If CDate(Fld) > #12/30/1899# Then
                                        SaveString = SaveString & Vb6Format(Fld, SystemDateFormat)
                                    End If
                                End If
                            End If
                        ElseIf OutFld = "REFERENCENO" Or OutFld = "SOURCEDOCNO" Or OutFld = "DOCNO" Then
                            ' don't convert fields
                            SaveString = SaveString & CType(Fld, String)
                        ElseIf objc.Fields(OutFld).FType = SAFTypeLibNET.SAFDataType.safDataTypeCurrency Or objc.Fields(OutFld).FType = SAFTypeLibNET.SAFDataType.safDataTypeDouble Or objc.Fields(OutFld).FType = SAFTypeLibNET.SAFDataType.safDataTypeLong Or objc.Fields(OutFld).FType = SAFTypeLibNET.SAFDataType.safDataTypeShort Or objc.Fields(OutFld).FType = SAFTypeLibNET.SAFDataType.safDataTypeByte Or objc.Fields(OutFld).FType = SAFTypeLibNET.SAFDataType.safDataTypeFormula Then
                            ' Numeric values get two decimals: 5 becomes "5.00".
                            SaveString = SaveString & Vb6Format(Fld, "0.00")

                        Else
                            SaveString = SaveString & CType(Fld, String)
                        End If
                    End If

                    ' Resets the error state and handler for the next part.
                    Err.Clear()
                    On Error GoTo GetExplanationEnd
                End If
            End If
        Next
        ' Single quotes can also come from field values; they are removed from the final text.
        GetExplanation = Replace(SaveString, "'", "")
GetExplanationEnd:
        On Error Resume Next
        R_Obj = Nothing
        objc = Nothing


    End Function

    ''' <summary>
    ''' Evaluates Params("Explanation") as a WinWrap Basic expression against the document in
    ''' Params("DocObj"). The value is passed back by overwriting Params("Explanation"), and only
    ''' when the script passes its syntax check.
    ''' </summary>
    Private Function GetExplanation2(ByRef Params As SAFParamsTypeLib.ISAFParams) As Boolean
        Dim script As String, NewObj As SAFTypeLibNET.ISAFObject, GRString As String
        Dim explanation As String, ID As Integer, AutoUpD As Boolean
        Dim MDoc As SAFTypeLibNET.ISAFObject, sb As BasicNoUIObj = Nothing
        script = ""
        explanation = ""

        GRString = ""
        On Error GoTo GetExplanation2End



        MDoc = CType(ParamsValue(Params, "DocObj"), SAFTypeLibNET.ISAFObject)
        explanation = CType(ParamsValue(Params, "Explanation"), String)
        ID = CType(ParamsValue(Params, "ID"), Integer)

        If explanation = "" Then
            GetExplanation2 = False
            GoTo GetExplanation2End
        End If

        ' Template literals use single quotes; turning them into double quotes makes 'x' a Basic
        ' string literal.
        explanation = Replace(explanation, "'", Chr(34))

        ' In Like, "!" outside brackets is literal, so this matches any text containing "docob!"
        ' followed later by another "!", in any case. Such expressions get a requery with link
        ' updating forced on, and the previous setting is restored afterwards.
        If explanation Like "*docob!*!*" Then
            AutoUpD = MDoc.Attributes(SAFTypeLibNET.ISAFObjectAttributeEnum.safObjAttrUpdateLinks)
            MDoc.let_Attributes(SAFTypeLibNET.ISAFObjectAttributeEnum.safObjAttrUpdateLinks, True)
            MDoc.Requery(True, True, False)
            MDoc.let_Attributes(SAFTypeLibNET.ISAFObjectAttributeEnum.safObjAttrUpdateLinks, AutoUpD)
        End If

        sb = New BasicNoUIObj
        sb.Secret = New Guid(GetSAXKey())
        sb.Initialize()
        sb.EventMode = True
        sb.AddExtension("$Feature IgnoreOnErrorIntoWithError On", Nothing)
        ' The document is wrapped as the selected item of a new object, which is registered as a
        ' script extension, the way the expression reaches the document.
        NewObj = mSAFConnect.Parent.NewObject("ISAFObject")

        NewObj.Attributes(SAFTypeLibNET.ISAFObjectAttributeEnum.safObjAttrSelItem) = MDoc
        sb.AddExtension("-DocOB.", NewObj)

        ' For an explanation such as DocOB.Name & "_", the script defines ScriptVal returning that
        ' expression, and an empty Sub Main follows.
        script = "Option Explicit" & vbCrLf & "Public Function ScriptVal" & vbCrLf & vbTab & "ScriptVal=" & explanation & vbCrLf & "End Function"


        sb.Code = script & vbCrLf & "Sub Main" & vbCrLf & "End Sub" & vbCrLf

        If sb.SyntaxCheck Then
            sb.Run = True
            GRString = sb.Evaluate("ScriptVal")

            ' Double quotes in the result would break the file name, so they are dropped.
            GRString = Replace(GRString, Chr(34), "")  ' Replace any "
            ParamsValue(Params, "Explanation") = GRString
        End If
GetExplanation2End:
        On Error Resume Next

        MDoc = Nothing
        NewObj = Nothing

        ' Runs on the error path as well, so the script engine is always shut down once it has
        ' been created.
        If Not sb Is Nothing Then
            sb.Shutdown()
            sb.Disconnect()
            sb = Nothing
        End If

    End Function


    ''' <summary>
    ''' Keeps at least one Include box on in the export dialog: sMessage names the box just changed,
    ''' and when both values are 0 that box is set back to 1 and Result reports the change. Ticked
    ''' boxes stay as they are.
    ''' </summary>
    Private Sub mCB_Notify(callerID As Integer, eNotify As SAFTypeLibNET.enuSAFNotifies, sMessage As String, vParam As Object, ByRef Result As Boolean) Handles mCB.NotifyNet
        Dim MyParams As SAFParamsTypeLib.ISAFParams = vParam
        ' Deal with mutually exclusive settings

        Select Case sMessage

            Case "IncludeOSFiles"
                If CType(ParamsValue(MyParams, "IncludeOSFiles", "Value"), Integer) = False And CType(ParamsValue(MyParams, "IncludeBaseFiles", "Value"), Integer) = False Then
                    ParamsValue(MyParams, "IncludeOSFiles", "Value") = 1
                    Result = True
                End If

            Case "IncludeBaseFiles"
                If CType(ParamsValue(MyParams, "IncludeOSFiles", "Value"), Integer) = False And CType(ParamsValue(MyParams, "IncludeBaseFiles", "Value"), Integer) = False Then
                    ParamsValue(MyParams, "IncludeBaseFiles", "Value") = 1
                    Result = True
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Each listed character becomes "_": "A/B: C" becomes "A_B_ C". This includes + [ ] = ; and ,
    ''' as well as the characters Windows rejects in file names.
    ''' </summary>
    Private Function ReplaceFileNameChars(ByVal FileName As String) As String
        'Replace undesirables
        FileName = Replace(FileName, Chr(34), "_")
        FileName = Replace(FileName, "?", "_")
        FileName = Replace(FileName, ":", "_")
        FileName = Replace(FileName, "*", "_")
        FileName = Replace(FileName, "/", "_")
        FileName = Replace(FileName, "\", "_")
        FileName = Replace(FileName, "<", "_")
        FileName = Replace(FileName, ">", "_")
        FileName = Replace(FileName, "|", "_")
        FileName = Replace(FileName, "+", "_")
        FileName = Replace(FileName, "[", "_")
        FileName = Replace(FileName, "]", "_")
        FileName = Replace(FileName, "=", "_")
        FileName = Replace(FileName, ";", "_")
        FileName = Replace(FileName, ",", "_")
        ReplaceFileNameChars = FileName
    End Function

    ''' <summary>
    ''' Gives the secret that GetExplanation2 passes to the script engine; the result depends only
    ''' on inExe.
    ''' </summary>
    Public Overloads Function GetSAXKey() As String Implements SAFPluginNET.ISAFImportExportNET.GetSAXKey
        If inExe = True Then
            GetSAXKey = SAXKey
        Else
            GetSAXKey = "{00000000-0000-0000-0000-000000000000}"
        End If
    End Function


    ''' <summary>
    ''' Exports the stored and linked files attached to the selected records into the folder named
    ''' by FileName, naming each one from a template. It returns False when the user declines a
    ''' prompt or an exception escapes, and True once the loop ends, even if some files failed.
    ''' </summary>
    Public Function ExportData(SAFConnect As SAFTypeLibNET.ISAFConnect, SAFObject As SAFTypeLibNET.ISAFObject, Selection As Object, FileName As String) As Boolean Implements SAFPluginNET.ISAFImportExportNET.ExportData
        Dim DlgParams As SAFParamsTypeLib.ISAFParams, Params As SAFParamsTypeLib.ISAFParams
        Dim GRComment As SAFTypeLibNET.ISAFObject, SAFFile As SAFTypeLibNET.ISAFObject
        Dim id As Object, LinkedFile As Object, Target As String
        Dim Answer As Boolean, Count As Integer

        mSAFConnect = SAFConnect
        mSAFObj = SAFObject
        SystemDateFormat = Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern
        mErrText = ""
        Try
            'FileName is the folder chosen in the host's folder dialog
            If Not IO.Directory.Exists(FileName) Then
                mCallback.Notify(0, SAFTypeLibNET.enuSAFNotifies.safNotifyQuestion, UIStrings.SStr(UIStrings.safStrings.str_FolderNotExistAskCreate, FileName), Nothing, Answer)
                If Not Answer Then Return False
                IO.Directory.CreateDirectory(FileName)
            ElseIf IO.Directory.EnumerateFileSystemEntries(FileName).Any() Then
                mCallback.Notify(0, SAFTypeLibNET.enuSAFNotifies.safNotifyQuestion, UIStrings.SStr(UIStrings.safStrings.str_FolderNotEmpty), Nothing, Answer)
                If Not Answer Then Return False
            End If

            'Options dialog, mCB keeps one of the Include boxes on
            DlgParams = CreateParams()
            ParamsValue(DlgParams, "IncludeBaseFiles", "Caption") = UIStrings.SStr(UIStrings.safStrings.str_IncludeBaseFiles)
            ParamsValue(DlgParams, "IncludeBaseFiles", "Value") = 1
            ParamsValue(DlgParams, "IncludeOSFiles", "Caption") = UIStrings.SStr(UIStrings.safStrings.str_IncludeOSFiles)
            ParamsValue(DlgParams, "IncludeOSFiles", "Value") = 1
            ParamsValue(DlgParams, "FileNameTemplate", "Caption") = UIStrings.SStr(UIStrings.safStrings.str_FileNameTemplate)
            ' The default template "SAFFile.Name" keeps each file's stored name; its extension is
            ' added back when the target is built.
            ParamsValue(DlgParams, "FileNameTemplate", "Value") = "SAFFile.Name"
            mCB = New ScriptProxy.SAFCBProxy
            ParamsValue(DlgParams, "Callback") = mCB
            Answer = False
            mCallback.Notify(0, SAFTypeLibNET.enuSAFNotifies.safNotifyParams, UIStrings.SStr(UIStrings.safStrings.str_SAFFileExport), DlgParams, Answer)
            If Not Answer Then Return False

            mCallback.Notify(0, SAFTypeLibNET.enuSAFNotifies.safNotifyProgress, UIStrings.SStr(UIStrings.safStrings.str_ExportingData), Nothing, Answer)
            For Each id In Selection
                ' Opens the comments whose field named after the object type equals the selected
                ' ID, passed as the query parameter.
                GRComment = mSAFConnect.Parent.InitObject("GRComment", "", mSAFObj.SAFType & "=?", "", SAFTypeLibNET.SAFRecordSetType.safRecordSetTypeDynaset, id)
                Do While Not GRComment.EOF
                    SAFFile = GRComment.Field("SAFFile")
                    If Not SAFFile Is Nothing Then
                        'A linked file has the path of the physical file, a stored one its data
                        LinkedFile = SAFFile.Field("FileName")
                        ' A file without a FileName is stored data and follows IncludeBaseFiles; a
                        ' linked file follows IncludeOSFiles. A value of 0 compares equal to
                        ' False.
                        If CType(ParamsValue(DlgParams, If(LinkedFile Is Nothing, "IncludeBaseFiles", "IncludeOSFiles"), "Value"), Integer) = False Then
                            'This kind of file is not included
                        ElseIf Not LinkedFile Is Nothing AndAlso Not IO.File.Exists(LinkedFile) Then
                            ' Missing linked files are skipped, not counted, and reported together
                            ' at the end.
                            mErrText = mErrText & vbCrLf & LinkedFile
                        Else
                            ' Both fields must be set before GetExplanation, which reads them; a
                            ' Name without an extension gives an empty mExtension.
                            mCommentID = GRComment.Field("ID")
                            mExtension = Mid(IO.Path.GetExtension(SAFFile.Field("Name")), 2)
                            Params = CreateParams()
                            ParamsValue(Params, "Explanation") = ParamsValue(DlgParams, "FileNameTemplate", "Value")
                            ParamsValue(Params, "ID") = id
                            ParamsValue(Params, "DocObj") = mSAFObj
                            ' Example: template "SAFFile.Name" and Name "Report: Q1.pdf" give
                            ' "Report: Q1", cleaned to "Report_ Q1", so the target is "Report_
                            ' Q1.pdf" in the chosen folder.
                            Target = IO.Path.Combine(FileName, ReplaceFileNameChars(GetExplanation(Params)) & "." & mExtension)
                            ' Answer is reset so only existing targets prompt; a declined
                            ' overwrite skips the file.
                            Answer = True
                            If IO.File.Exists(Target) Then mCallback.Notify(0, SAFTypeLibNET.enuSAFNotifies.safNotifyQuestion, UIStrings.SStr(UIStrings.safStrings.str_OverwriteFile, Target), Nothing, Answer)
                            If Answer Then
                                Try
                                    If LinkedFile Is Nothing Then
                                        ' Stored files are written from their Data field; linked
                                        ' files are copied with overwrite on, since any overwrite
                                        ' was already confirmed.
                                        IO.File.WriteAllBytes(Target, SAFFile.Field("Data"))
                                    Else
                                        IO.File.Copy(LinkedFile, Target, True)
                                    End If
                                    Count = Count + 1
                                Catch
                                    mCallback.Notify(0, SAFTypeLibNET.enuSAFNotifies.safNotifyError, UIStrings.SStr(UIStrings.safStrings.str_FileExpError, Target, id), Nothing, Answer)
                                End Try
                            End If
                        End If
                    End If
                    ' Reached on every branch, so skipped and failed files still advance the
                    ' comment list.
                    GRComment.MoveNext()
                Loop
            Next

            If mErrText <> "" Then mCallback.Notify(0, SAFTypeLibNET.enuSAFNotifies.safNotifyMessage, UIStrings.SStr(UIStrings.safStrings.str_FileNotFound) & mErrText, Nothing, Answer)
            If Count > 0 Then
                mCallback.Notify(0, SAFTypeLibNET.enuSAFNotifies.safNotifyMessage, UIStrings.SStr(UIStrings.safStrings.str_ExportOK, Count), Nothing, Answer)
            Else
                mCallback.Notify(0, SAFTypeLibNET.enuSAFNotifies.safNotifyMessage, UIStrings.SStr(UIStrings.safStrings.str_NoData), Nothing, Answer)
            End If
            Return True
        Catch ex As Exception
            mCallback.Notify(0, SAFTypeLibNET.enuSAFNotifies.safNotifyError, UIStrings.SStr(UIStrings.safStrings.str_ExpDataError) & ex.Message, Nothing, Answer)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Import is not supported; the result is always Nothing.
    ''' </summary>
    Public Function ImportData(SAFConnect As SAFTypeLibNET.ISAFConnect, FileName As String) As Object Implements SAFPluginNET.ISAFImportExportNET.ImportData
        ImportData = Nothing
    End Function

    ReadOnly Property ImportFileMask As String Implements SAFPluginNET.ISAFImportExportNET.ImportFileMask
        Get
            ImportFileMask = ""
        End Get

    End Property
End Class
