' Stand-in for the host program's database: SAFConnect, SAFEngine and SAFObject keep records in
' memory, read from a data file with one record a line: SAFType;Field=Value;Field=Value.

Namespace SAFHost

    Public Class SAFConnect
        Implements ISAFConnect
        Private ReadOnly mEngine As New SAFEngine()

        Public ReadOnly Property Parent As ISAFEngine Implements ISAFConnect.Parent
            Get
                Return mEngine
            End Get
        End Property

        Public Sub Load(FileName As String)
            For Each Line As String In File.ReadAllLines(FileName, Encoding.UTF8)
                If Line.Trim() <> "" Then AddRecord(Line)
            Next
        End Sub

        Public Sub AddRecord(Line As String)
            Dim Parts() As String = Line.Split(";"c)
            Dim Record As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            For Each Part As String In Parts.Skip(1)
                Dim Pair() As String = Part.Split("="c, 2)
                Record(Pair(0).Trim()) = ParseValue(Pair(0).Trim(), Pair(1))
            Next
            If Not mEngine.Tables.ContainsKey(Parts(0)) Then mEngine.Tables(Parts(0)) = New List(Of Dictionary(Of String, Object))
            mEngine.Tables(Parts(0)).Add(Record)
        End Sub

        Private Shared Function ParseValue(Name As String, Text As String) As Object
            Dim DateValue As Date, IntegerValue As Integer, DoubleValue As Double
            If Name = "Data" Then Return Encoding.UTF8.GetBytes(Text)
            If Date.TryParseExact(Text, "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, DateValue) Then Return DateValue
            If Integer.TryParse(Text, NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture, IntegerValue) Then Return IntegerValue
            If Text.Contains("."c) AndAlso Double.TryParse(Text, NumberStyles.Float, CultureInfo.InvariantCulture, DoubleValue) Then Return DoubleValue
            Return Text
        End Function
    End Class

    Public Class SAFEngine
        Implements ISAFEngine
        Friend ReadOnly Tables As New Dictionary(Of String, List(Of Dictionary(Of String, Object)))(StringComparer.OrdinalIgnoreCase)

        ' Filter: Field=Value terms joined by " AND ", compared as text; a ? takes the next of Values.
        Public Function InitObject(SAFType As String, Fields As String, Filter As String, Order As String, RecordSetType As SAFRecordSetType, ParamArray Values() As Object) As ISAFObject Implements ISAFEngine.InitObject
            Dim Table As List(Of Dictionary(Of String, Object)) = Nothing
            Dim Terms As New List(Of String())
            Dim Index As Integer = 0
            If Filter <> "" Then
                For Each Term As String In Filter.Split(" AND ")
                    Dim Pair() As String = Term.Split("="c, 2)
                    Dim Value As String = Pair(1).Trim().Trim("'"c)
                    If Value = "?" Then
                        Value = CStr(Values(Index))
                        Index += 1
                    End If
                    Terms.Add({Pair(0).Trim(), Value})
                Next
            End If
            Tables.TryGetValue(SAFType, Table)
            Dim Rows = If(Table, New List(Of Dictionary(Of String, Object))).Where(
                Function(Row) Terms.All(Function(T) Row.ContainsKey(T(0)) AndAlso CStr(Row(T(0))) = T(1))).ToList()
            Return New SAFObject(Me, SAFType, Rows)
        End Function

        Public Function newISAFParams() As SAFParamsTypeLib.ISAFParams Implements ISAFEngine.newISAFParams
            Return Mellaria.SAF.ServFunctions.CreateParams()
        End Function

        Public Function NewObject(ClassName As String) As Object Implements ISAFEngine.NewObject
            Return New SAFObject(Me, "", New List(Of Dictionary(Of String, Object)))
        End Function
    End Class

    ' The records of one SAF type, positioned on the current one.
    Public Class SAFObject
        Implements ISAFObject
        Private ReadOnly mEngine As SAFEngine
        Private ReadOnly mRows As List(Of Dictionary(Of String, Object))
        Private ReadOnly mAttributes As New Dictionary(Of ISAFObjectAttributeEnum, Object)
        Private mPosition As Integer

        Friend Sub New(Engine As SAFEngine, SAFType As String, Rows As List(Of Dictionary(Of String, Object)))
            mEngine = Engine
            Me.SAFType = SAFType
            mRows = Rows
        End Sub

        Public ReadOnly Property SAFType As String Implements ISAFObject.SAFType

        ' A field named like a SAF type that has records links to that type's record with that ID.
        Public ReadOnly Property Field(Name As String) As Object Implements ISAFObject.Field
            Get
                Dim Value As Object = Nothing
                If EOF OrElse Not mRows(mPosition).TryGetValue(Name, Value) Then Return Nothing
                If mEngine.Tables.ContainsKey(Name) Then Return mEngine.InitObject(Name, "", "ID=?", "", SAFRecordSetType.safRecordSetTypeDynaset, Value)
                Return Value
            End Get
        End Property

        Public ReadOnly Property Fields(Name As String) As ISAFField Implements ISAFObject.Fields
            Get
                Return New SAFField(Field(Name))
            End Get
        End Property

        Public Property Attributes(Attr As ISAFObjectAttributeEnum) As Object Implements ISAFObject.Attributes
            Get
                Dim Value As Object = Nothing
                mAttributes.TryGetValue(Attr, Value)
                Return Value
            End Get
            Set(Value As Object)
                mAttributes(Attr) = Value
            End Set
        End Property

        Public Sub let_Attributes(Attr As ISAFObjectAttributeEnum, Value As Object) Implements ISAFObject.let_Attributes
            Attributes(Attr) = Value
        End Sub

        ' The records are always current.
        Public Sub Requery(Links As Boolean, Fields As Boolean, Position As Boolean) Implements ISAFObject.Requery
        End Sub

        Public ReadOnly Property EOF As Boolean Implements ISAFObject.EOF
            Get
                Return mPosition >= mRows.Count
            End Get
        End Property

        Public Sub MoveNext() Implements ISAFObject.MoveNext
            mPosition += 1
        End Sub
    End Class

    Public Class SAFField
        Implements ISAFField

        Friend Sub New(Value As Object)
            FType = If(TypeOf Value Is Date, SAFDataType.safDataTypeDate, If(TypeOf Value Is Integer, SAFDataType.safDataTypeLong,
                    If(TypeOf Value Is Double, SAFDataType.safDataTypeDouble, SAFDataType.safDataTypeText)))
        End Sub

        Public ReadOnly Property FType As SAFDataType Implements ISAFField.FType
    End Class

End Namespace
