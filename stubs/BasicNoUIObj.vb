' Stand-in for the WinWrap Basic script engine (WinWrap.Basic.BasicNoUIObj): the script is compiled
' as Visual Basic with Microsoft.CodeAnalysis.VisualBasic and its functions are called through reflection.

Namespace WinWrap.Basic

    Public Class BasicNoUIObj
        Private ReadOnly mExtensions As New Dictionary(Of String, Object)
        Private mModule As Type

        Public Property Secret As Guid
        Public Property EventMode As Boolean
        Public Property Run As Boolean
        Public Property Code As String

        Public Sub Initialize()
        End Sub

        ' Each object becomes a module field named by the extension's text without "-" and ".".
        Public Sub AddExtension(Text As String, Obj As Object)
            If Obj IsNot Nothing Then mExtensions(Text.Replace("-", "").Replace(".", "")) = Obj
        End Sub

        ' Compiles Code, its first line first and the rest inside a module, and says whether it compiled.
        Public Function SyntaxCheck() As Boolean
            Dim Lines() As String = Code.Split({vbCrLf}, 2, StringSplitOptions.None)
            Dim Source As String = Lines(0) & vbCrLf & "Public Module ScriptModule" & vbCrLf
            For Each Name As String In mExtensions.Keys
                Source &= "Public " & Name & " As Object" & vbCrLf
            Next
            Source &= If(Lines.Length > 1, Lines(1), "") & vbCrLf & "End Module"
            Dim References = CStr(AppContext.GetData("TRUSTED_PLATFORM_ASSEMBLIES")).Split(Path.PathSeparator).Select(Function(F) MetadataReference.CreateFromFile(F))
            Dim Options As New VisualBasicCompilationOptions(OutputKind.DynamicallyLinkedLibrary, globalImports:=GlobalImport.Parse("System", "Microsoft.VisualBasic"))
            Dim Compilation = VisualBasicCompilation.Create("Script" & Guid.NewGuid().ToString("N"), {VisualBasicSyntaxTree.ParseText(Source)}, References, Options)
            Using Image As New MemoryStream()
                If Not Compilation.Emit(Image).Success Then Return False
                mModule = Assembly.Load(Image.ToArray()).GetType("ScriptModule")
            End Using
            For Each Extension In mExtensions
                mModule.GetField(Extension.Key).SetValue(Nothing, Extension.Value)
            Next
            Return True
        End Function

        Public Function Evaluate(Name As String) As String
            Return CStr(mModule.GetMethod(Name).Invoke(Nothing, Nothing))
        End Function

        Public Sub Shutdown()
        End Sub

        Public Sub Disconnect()
        End Sub
    End Class

End Namespace
