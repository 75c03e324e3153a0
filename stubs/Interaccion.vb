''' <summary>
''' Stand-in for Microsoft.VisualBasic's MsgBox and InputBox, which need Windows Forms and throw
''' PlatformNotSupportedException on .NET on Linux. The message goes to the terminal and the answer
''' is read from it ("" at the end of input, as a cancelled InputBox gives).
''' </summary>
Public Module Interaccion
    Public Function MsgBox(Prompt As Object, Optional Buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional Title As Object = Nothing) As MsgBoxResult
        Console.WriteLine(Title & ": " & Prompt)
        Return MsgBoxResult.Ok
    End Function

    Public Function InputBox(Prompt As String, Optional Title As String = "", Optional DefaultResponse As String = "") As String
        Console.Write(Title & ": " & Prompt & " ")
        Return If(Console.ReadLine(), "")
    End Function
End Module
