Imports System.Reflection

''' <summary>
''' Runs frmMain as the program does (its Load runs when it is shown) on a thread of its own, and
''' answers the message boxes it opens, keeping their texts.
''' </summary>
Public Class Harness
    Public ReadOnly Form As DSVGA_SW.frmMain
    Public ReadOnly Messages As New List(Of String)

    Private Sub New(form As DSVGA_SW.frmMain)
        Me.Form = form
    End Sub

    Public Shared Sub Run(body As Action(Of Harness))
        Dim failure As Exception = Nothing
        Dim t As New Threading.Thread(
            Sub()
                Try
                    Dim h As New Harness(New DSVGA_SW.frmMain())
                    Dim answer As New Timer With {.Interval = 50}
                    AddHandler answer.Tick, AddressOf h.Answer
                    answer.Start()
                    h.Form.Show()
                    Try
                        body(h)
                    Finally
                        answer.Stop()
                        h.Form.Hide()
                    End Try
                Catch ex As Exception
                    failure = ex
                End Try
            End Sub)
        t.SetApartmentState(Threading.ApartmentState.STA)
        t.Start()
        t.Join()
        If failure IsNot Nothing Then Throw New Exception("UI thread failed", failure)
    End Sub

    ''' <summary>Closes every form other than frmMain, pressing its Yes or OK button.</summary>
    Private Sub Answer(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If f Is Form Then Continue For
            Messages.Add(MessageText(f))
            Dim ok = f.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text.Replace("&", "") = "Yes" OrElse b.Text.Replace("&", "") = "OK")
            If ok IsNot Nothing Then ok.PerformClick() Else f.Close()
        Next
    End Sub

    Private Shared Function MessageText(f As Form) As String
        Dim texts = f.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).
            Where(Function(fi) fi.FieldType Is GetType(String)).
            Select(Function(fi) CStr(fi.GetValue(f)))
        Return String.Join("|", texts.Where(Function(s) Not String.IsNullOrEmpty(s)))
    End Function

    ''' <summary>A private field of frmMain.</summary>
    Public Function Field(Of T)(name As String) As T
        Return CType(GetType(DSVGA_SW.frmMain).GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(Form), T)
    End Function

    Public Function Control(Of T As Control)(name As String) As T
        Return CType(Form.Controls.Find(name, True).Single(), T)
    End Function

    Public Sub Click(name As String)
        Control(Of Button)(name).PerformClick()
    End Sub

    Public Function Boxes(name As String) As String()
        Return Field(Of TextBox())(name).Select(Function(b) If(b Is Nothing, Nothing, b.Text)).ToArray()
    End Function
End Class
