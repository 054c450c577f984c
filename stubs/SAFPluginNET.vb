' Stand-in for the host program's plug-in contract Mellaria.SAF.SAFPluginNET: what the host
' calls on a plug-in library (ISAFPluginNET) and on the import/export object it creates.

Namespace Mellaria.SAF.SAFPluginNET

    Public Interface ISAFPluginNET
        Function CreatePlugin(Name As String, Optional Language As SAFLanguageEnum = SAFLanguageEnum.SAFLANG_ENG) As ISAFImportExportNET
        Function PluginTypes() As HashSet(Of IPluginTypeInfoNET)
    End Interface

    Public Interface IPluginTypeInfoNET
        Property ClassName As String
        Property ClassToReplace As String
        Property PluginType As SAFPluginTypeEnum
        Property SupportedSAFTypes As HashSet(Of String)
        Property Description As Dictionary(Of SAFLanguageEnum, String)
    End Interface

    Public Class PluginTypeInfoNET
        Implements IPluginTypeInfoNET
        Public Property ClassName As String Implements IPluginTypeInfoNET.ClassName
        Public Property ClassToReplace As String Implements IPluginTypeInfoNET.ClassToReplace
        Public Property PluginType As SAFPluginTypeEnum Implements IPluginTypeInfoNET.PluginType
        Public Property SupportedSAFTypes As HashSet(Of String) Implements IPluginTypeInfoNET.SupportedSAFTypes
        Public Property Description As Dictionary(Of SAFLanguageEnum, String) Implements IPluginTypeInfoNET.Description
    End Class

    Public Interface ISAFImportExportNET
        Property IsNETPlugin As Boolean
        Property Mode As String
        WriteOnly Property Callback As ISAFCallback
        Property Properties As SAFParamsTypeLib.ISAFParams
        Function SetOptions(SAFObject As ISAFObject, Selection As Object) As Boolean
        Function GetSAXKey() As String
        Function ImportData(SAFConnect As ISAFConnect, FileName As String) As Object
        ReadOnly Property ImportFileMask As String
        Function ExportData(SAFConnect As ISAFConnect, SAFObject As ISAFObject, Selection As Object, FileName As String) As Boolean
    End Interface

End Namespace
