' Holds the user-facing texts of the SAF file export in English, Estonian and Russian, keyed by
' the safStrings IDs. LoadSAFStrings fills a table with one row per ID and one column per language
' through Map_Str. It must run before SStr, because the table is only allocated there. SStr then
' reads the column chosen by gSAFLanguage, falls back to the English column, and replaces each %s
' placeholder with the caller's arguments in order.
Option Compare Text
Option Explicit On
Option Strict On

Friend Module UIStrings
    '
    'Language independent StringIDs
    '
    Public Enum safStrings
        ''' <summary>
        ''' str_First and str_Last only mark the bounds, and SStr returns an empty string for them.
        ''' New IDs belong between them and also need a Map_Str call in LoadSAFStrings.
        ''' </summary>
        str_First = 0
        str_ExportOK
        str_SAFFileExport
        str_ExpDataError
        str_FileExpError
        str_OverwriteFile
        str_NoData
        str_FolderNotEmpty
        str_FolderNotExistAskCreate
        str_FileNotFound
        str_Folder
        str_FileNameTemplate
        str_Article
        str_Company
        str_Employee
        str_PDInvoice
        str_Document
        str_Person
        str_GDDPurchase
        str_IncludeBaseFiles
        str_IncludeOSFiles
        str_ExportLinkedGDDPurchaseFiles
        str_ExportingData
        str_Last
    End Enum

    ''' <summary>
    ''' Chooses the column SStr reads. A value outside the SLE_Eng to SLE_Rus range makes SStr use
    ''' English.
    ''' </summary>
    Public gSAFLanguage As SAFTypeLibNET.SAFLanguageEnum

    'Language dependent strings
    'Defaults - UI strings, SAF Engine strings (errors , popups)
    '================================================================
    Dim strArray(,) As String

    Public Sub LoadSAFStrings()
        ' The first bound is str_Last, so every ID up to str_Last has a row. The second bound
        ' must cover the language values used as column indexes.
        ReDim strArray(safStrings.str_Last, 5)

        ' No call here passes a Russian text, so Map_Str fills the Russian column with the English
        ' one.
        Map_Str(safStrings.str_ExportOK, _
      "Data export finished" & vbNewLine & _
      "Exported %s file(s)", _
      "Andmete eksport lõpetatud" & vbNewLine & _
      "Eksporditud %s fail(i)")

        Map_Str(safStrings.str_SAFFileExport, _
       "SAF files export", _
       "SAF failide eksport")

        Map_Str(safStrings.str_ExpDataError, _
        "Data export error: ", _
        "Viga andmete ekspordil: ")

        Map_Str(safStrings.str_FileExpError, _
        "File export error." & vbNewLine & "Filepath:'%s'" & vbNewLine & "DocID:%s", _
        "Viga faili ekspordil." & vbNewLine & "Fail:'%s'" & vbNewLine & "Dokumendi ID:%s")

        Map_Str(safStrings.str_FolderNotExistAskCreate, _
       "Folder '%s' does not exist, create?", _
       "Kausta '%s' ei eksisteeri, kas tekitada?")

        Map_Str(safStrings.str_FileNotFound, _
            "Physical files not found, cannot copy to destination folder:", _
            "Seotud faile ei leitud, ei saa kopeerida etteantud kausta:")

        ' Interfejsi failikomponentide kaustavalikud
        Map_Str(safStrings.str_Folder, _
         "Folder", _
         "Kaust")

        Map_Str(safStrings.str_FileNameTemplate, _
          "Filename template", _
          "Failinime makett")


        Map_Str(safStrings.str_Article, "Article", "Artikkel")
        Map_Str(safStrings.str_Company, "Company", "Firma")
        Map_Str(safStrings.str_PDInvoice, "Purchase invoice", "Ostuarve")
        Map_Str(safStrings.str_Employee, "Employee", "Töötaja")
        Map_Str(safStrings.str_Document, "Document", "Dokument")
        Map_Str(safStrings.str_Person, "Person", "Isik")
        Map_Str(safStrings.str_GDDPurchase, "Purchase document", "Ostudokument")

        Map_Str(safStrings.str_IncludeBaseFiles, "Files from database", "Failid andmebaasist")
        Map_Str(safStrings.str_IncludeOSFiles, "Linked(physical) files", "Lingitud(füüsilised) failid")

        Map_Str(safStrings.str_ExportLinkedGDDPurchaseFiles, "Linked nonaccepted purchase document files", _
        "Seotud aktsepteerimata ostudokumentide failid")


        Map_Str(safStrings.str_FolderNotEmpty, _
        "Folder is not empty. Proceed anyway?", _
        "Kaust ei ole tühi. Kas eksportida vaatamata sellele?")

        Map_Str(safStrings.str_OverwriteFile, "File %s already exists. Overwrite?", "Fail %s on juba olemas, kas kirjutada üle?")
        Map_Str(safStrings.str_NoData, "No files to export", "Ei leidu ühtegi faili eksportimiseks")

        Map_Str(safStrings.str_ExportingData, "Exporting data...", "Andmete eksport...")

    End Sub
    Public Function SStr(ByVal sID As safStrings, ByVal ParamArray Params() As Object) As String
        Dim S As String
        Dim tokens() As String
        ' Params - Tabeli elementide asendused %s kohtadesse
        S = ""

        ' Only IDs strictly between the two sentinels are looked up; any other ID gives an empty
        ' string.
        If (sID > safStrings.str_First And sID < safStrings.str_Last) Then

            If (gSAFLanguage >= SAFTypeLibNET.SAFLanguageEnum.SLE_Eng And gSAFLanguage <= SAFTypeLibNET.SAFLanguageEnum.SLE_Rus) Then
                S = strArray(CInt(sID), CInt(gSAFLanguage))
            End If

            ' An empty entry for the chosen language, or a language out of range, falls back to
            ' the English text.
            If Len(S) = 0 Then S = strArray(CInt(sID), CInt(SAFTypeLibNET.SAFLanguageEnum.SLE_Eng))

            ' With no arguments, any %s stays in the returned text as written.
            If UBound(Params) >= 0 Then
                ' Text pieces and arguments are interleaved. For example, str_OverwriteFile with
                ' "a.txt" splits into "File " and " already exists. Overwrite?". Step x=0 adds
                ' "File " and then "a.txt", and x=1 adds the rest, giving "File a.txt already
                ' exists. Overwrite?".
                tokens = Split(S, "%s")
                S = ""
                Dim y As Integer = UBound(Params)
                ' The loop runs to the larger of the two counts. Surplus arguments are appended at
                ' the end, and a %s with no matching argument is dropped, so str_FileExpError
                ' given one argument ends with an empty DocID value.
                If UBound(tokens) > y Then y = UBound(tokens)
                For x As Integer = 0 To y
                    If x <= UBound(tokens) Then S = S + tokens(x)
                    If x <= UBound(Params) Then S = S + CStr(Params(x))
                Next
            End If
        Else
            S = ""
        End If

        Return S

    End Function

    'This sub assigns a string to the string ID array
    'for corresponding language
    Private Sub Map_Str(ByRef sID As safStrings, ByRef s_Eng As String, _
    ByRef s_Est As String, Optional ByRef s_Rus As String = "")
        strArray(CInt(sID), CInt(SAFTypeLibNET.SAFLanguageEnum.SLE_Eng)) = s_Eng
        ' Estonian and Russian default to the English text when they are empty, so those columns
        ' hold a text for each mapped ID.
        strArray(CInt(sID), CInt(SAFTypeLibNET.SAFLanguageEnum.SLE_Est)) = If(Len(s_Est) > 0, s_Est, s_Eng)
        strArray(CInt(sID), CInt(SAFTypeLibNET.SAFLanguageEnum.SLE_Rus)) = If(Len(s_Rus) > 0, s_Rus, s_Eng)
    End Sub
End Module
