' Stand-in for the host program's type library SAFTypeLibNET: the enums and interfaces that the
' host hands to its plug-ins, with the members the plug-in and the start call.
Namespace SAFTypeLibNET

    Public Enum SAFLanguageEnum
        SAFLANG_EMPTY = 0
        SAFLANG_ENG = 1
        SAFLANG_EST = 2
        SAFLANG_RUS = 3
        SLE_Eng = 1
        SLE_Est = 2
        SLE_Rus = 3
    End Enum

    Public Enum SAFPluginTypeEnum
        PT_IMPORT_EXPORT = 1
    End Enum

    Public Enum SAFRecordSetType
        safRecordSetTypeDynaset = 1
    End Enum

    Public Enum ISAFObjectAttributeEnum
        safObjAttrUpdateLinks = 1
        safObjAttrSelItem = 2
    End Enum

    Public Enum SAFDataType
        safDataTypeText = 1
        safDataTypeDate
        safDataTypeCurrency
        safDataTypeDouble
        safDataTypeLong
        safDataTypeShort
        safDataTypeByte
        safDataTypeFormula
    End Enum

    Public Enum enuSAFNotifies
        safNotifyMessage = 1
        safNotifyError
        safNotifyQuestion
        safNotifyProgress
        safNotifyParams
        safNotifyParamChanged
    End Enum

    Public Interface ISAFCallback
        Sub Notify(callerID As Integer, eNotify As enuSAFNotifies, sMessage As String, vParam As Object, ByRef Result As Boolean)
    End Interface

    Public Interface ISAFConnect
        ReadOnly Property Parent As ISAFEngine
    End Interface

    Public Interface ISAFEngine
        Function InitObject(SAFType As String, Fields As String, Filter As String, Order As String, RecordSetType As SAFRecordSetType, ParamArray Values() As Object) As ISAFObject
        Function newISAFParams() As SAFParamsTypeLib.ISAFParams
        Function NewObject(ClassName As String) As Object
    End Interface

    Public Interface ISAFField
        ReadOnly Property FType As SAFDataType
    End Interface

    Public Interface ISAFObject
        ReadOnly Property SAFType As String
        ReadOnly Property Field(Name As String) As Object
        ReadOnly Property Fields(Name As String) As ISAFField
        Property Attributes(Attr As ISAFObjectAttributeEnum) As Object
        Sub let_Attributes(Attr As ISAFObjectAttributeEnum, Value As Object)
        Sub Requery(Links As Boolean, Fields As Boolean, Position As Boolean)
        ReadOnly Property EOF As Boolean
        Sub MoveNext()
    End Interface

End Namespace
