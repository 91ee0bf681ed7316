Imports System.Threading

''' <summary>
''' Runs one Form1 on a thread of its own, as the program does, and drives its controls as a user
''' would. A timer on that thread answers each message box with the button named in Answer and
''' records its title and text, so that no test waits on a box.
''' </summary>
Public Class DemoWindow
    Implements IDisposable

    Public Form As Form1
    Public ReadOnly Boxes As New List(Of String)
    Public Answer As String = "OK"
    Private ReadOnly UiThread As Thread

    Public Sub New()
        Dim Shown As New ManualResetEvent(False)
        UiThread = New Thread(Sub()
                                  Form = New Form1
                                  Dim Closer As New Windows.Forms.Timer With {.Interval = 200}
                                  AddHandler Closer.Tick, AddressOf AnswerBoxes
                                  AddHandler Form.Shown, Sub() Shown.Set()
                                  Closer.Start()
                                  Application.Run(Form)
                              End Sub)
        UiThread.SetApartmentState(ApartmentState.STA)
        UiThread.Start()
        Shown.WaitOne()
    End Sub

    Private Sub AnswerBoxes(ByVal sender As Object, ByVal e As EventArgs)
        For Each Box As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f IsNot Form).ToList
            Dim Text As Object = Box.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Box)
            Boxes.Add(Box.Text + ": " + CStr(Text))
            Dim Buttons = Box.Controls.OfType(Of Button)()
            Dim Pressed As Button = If(Buttons.FirstOrDefault(Function(b) b.Text.Replace("&", "") = Answer), Buttons.First)
            Pressed.PerformClick()
        Next
    End Sub

    ''' <summary>
    ''' Runs Action on the window's thread and returns once it is done, its message boxes answered.
    ''' </summary>
    Public Function Run(Of T)(ByVal Action As Func(Of T)) As T
        Return CType(Form.Invoke(Action), T)
    End Function

    Public Sub Run(ByVal Action As Action)
        Form.Invoke(Action)
    End Sub

    Public Function Evaluate(ByVal Expression As String) As String
        Return Run(Function()
                       Form.cmbExpression.Text = Expression
                       Form.btnEval.PerformClick()
                       Return Form.txtResult.Text
                   End Function)
    End Function

    ''' <summary>
    ''' Defines each of the definitions, separated by |, with the Define button.
    ''' </summary>
    Public Sub Define(ByVal Definitions As String)
        Run(Sub()
                For Each Definition In Definitions.Split("|"c)
                    Form.cmbDefine.Text = Definition
                    Form.btnDefine.PerformClick()
                Next
            End Sub)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Invoke(New Action(AddressOf Form.Close))
        UiThread.Join()
    End Sub
End Class
