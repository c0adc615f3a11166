Imports System.Drawing
Imports System.Reflection
Imports System.Windows.Forms

' Drives forms the way a user does, from the test's own thread: WhenShown acts on a form once it is
' shown (a modal one included, from inside its message loop), and Raise calls a control's
' protected On... method for a click, a key or a mouse press.
Public Module FormDriver

    Public Sub WhenShown(Of T As Form)(ByVal i_Action As Action(Of T))
        Dim l_Timer As New Timer With {.Interval = 50}
        AddHandler l_Timer.Tick, Sub()
                                     Dim l_Form As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(i_Form) i_Form.Visible)
                                     If l_Form IsNot Nothing Then
                                         l_Timer.Stop()
                                         l_Timer.Dispose()
                                         i_Action(l_Form)
                                     End If
                                 End Sub
        l_Timer.Start()
    End Sub

    Public Sub Raise(ByVal i_Control As Control, ByVal i_Method As String, ByVal i_Arguments As EventArgs)
        i_Control.GetType().GetMethod(i_Method, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {i_Arguments.GetType()}, Nothing).Invoke(i_Control, {i_Arguments})
    End Sub

    Public Function Find(Of T As Control)(ByVal i_Parent As Control, ByVal i_Name As String) As T
        Return CType(i_Parent.Controls.Find(i_Name, True).Single(), T)
    End Function

    ' The colour on the screen at a point of a control's client area.
    Public Function ScreenPixel(ByVal i_Control As Control, ByVal i_Point As Point) As Integer
        Using l_Screen As New Bitmap(1, 1)
            Using l_Graphics As Graphics = Graphics.FromImage(l_Screen)
                l_Graphics.CopyFromScreen(i_Control.PointToScreen(i_Point), Point.Empty, New Size(1, 1))
            End Using
            Return l_Screen.GetPixel(0, 0).ToArgb()
        End Using
    End Function

    ' Runs the message loop until the condition holds, for at most five seconds.
    Public Function WaitFor(ByVal i_Condition As Func(Of Boolean)) As Boolean
        Dim l_Until As Date = Date.Now.AddSeconds(5)
        While Not i_Condition() AndAlso Date.Now < l_Until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        Return i_Condition()
    End Function

End Module
