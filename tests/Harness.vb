Imports System.Reflection
Imports DSVGA_SW

''' <summary>
''' Runs frmMain as the program does (its Load runs when it is shown) on a thread of its own, and
''' answers the message boxes and dialogs it opens, keeping their texts. Behind COM1 sits the
''' stand-in board, which keeps its state for the whole test run.
''' </summary>
Public Class Harness
    Public ReadOnly Form As frmMain
    Public ReadOnly Messages As New List(Of String)
    ''' <summary>The messages shown while frmMain loaded; Messages holds those shown after it.</summary>
    Public StartUpMessages As String()
    ''' <summary>The file name an open-file dialog is answered with.</summary>
    Public DialogFile As String

    Private Sub New(form As frmMain)
        Me.Form = form
    End Sub

    Public Shared Sub Run(body As Action(Of Harness), Optional choosePort As Boolean = True)
        Dim failure As Exception = Nothing
        Dim t As New Threading.Thread(
            Sub()
                Try
                    Dim h As New Harness(New frmMain())
                    Dim answer As New Timer With {.Interval = 50}
                    AddHandler answer.Tick, AddressOf h.Answer
                    answer.Start()
                    h.Form.Show()
                    h.StartUpMessages = h.Messages.ToArray()
                    h.Messages.Clear()
                    Try
                        If choosePort Then h.Form.cmbPort.SelectedIndex = 0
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
        If Not t.Join(TimeSpan.FromMinutes(2)) Then Throw New TimeoutException("frmMain hung")
        If failure IsNot Nothing Then Throw New Exception("UI thread failed", failure)
    End Sub

    ''' <summary>Answers every form but frmMain: a file dialog with DialogFile (Cancel when Nothing), a message box with Yes or OK.</summary>
    Private Sub Answer(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If f Is Form OrElse Not f.Visible Then Continue For
            Dim buttons = f.Controls.OfType(Of Button)().ToDictionary(Function(b) b.Text.Replace("&", ""))
            If buttons.ContainsKey("Open") Then
                If DialogFile Is Nothing Then
                    buttons("Cancel").PerformClick()
                Else
                    Descendants(f).OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = DialogFile
                    buttons("Open").PerformClick()
                End If
                Continue For
            End If
            Messages.Add(MessageText(f))
            If buttons.ContainsKey("Yes") Then
                buttons("Yes").PerformClick()
            ElseIf buttons.ContainsKey("OK") Then
                buttons("OK").PerformClick()
            Else
                f.Close()
            End If
        Next
    End Sub

    Private Shared Function Descendants(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(Descendants(x)))
    End Function

    Private Shared Function MessageText(f As Form) As String
        Dim texts = f.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).
            Where(Function(fi) fi.FieldType Is GetType(String)).
            Select(Function(fi) CStr(fi.GetValue(f)))
        Return String.Join("|", texts.Where(Function(s) Not String.IsNullOrEmpty(s)))
    End Function

    ''' <summary>A private field of frmMain.</summary>
    Public Function Field(Of T)(name As String) As T
        Return CType(FieldInfo(name).GetValue(Form), T)
    End Function

    Public Sub SetField(name As String, value As Object)
        FieldInfo(name).SetValue(Form, value)
    End Sub

    Private Shared Function FieldInfo(name As String) As FieldInfo
        Return GetType(frmMain).GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic)
    End Function

    ''' <summary>Runs body with the board's cable pulled out of the stand-in port.</summary>
    Public Sub Unplugged(body As Action)
        Dim cable = Form.SerialPort1.GetType().GetField("Unplugged", BindingFlags.Static Or BindingFlags.NonPublic)
        cable.SetValue(Nothing, True)
        Try
            body()
        Finally
            cable.SetValue(Nothing, False)
        End Try
    End Sub

    ''' <summary>Clicks a button as a user would: its tab page is brought to the front first.</summary>
    Public Sub Click(button As Button)
        Dim page = button.Parent
        While page IsNot Nothing AndAlso TypeOf page IsNot TabPage
            page = page.Parent
        End While
        If page IsNot Nothing Then Form.tabRegisters.SelectedTab = CType(page, TabPage)
        button.PerformClick()
    End Sub

    ''' <summary>Raises a protected event method of a control, such as OnScroll or OnMouseClick.</summary>
    Public Shared Sub Raise(control As Control, method As String, args As EventArgs)
        Dim m = control.GetType().GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, {args.GetType()}, Nothing)
        m.Invoke(control, {args})
    End Sub

    Public Function Boxes(name As String) As TextBox()
        Return Field(Of TextBox())(name)
    End Function

    Public Function Texts(name As String) As String()
        Return Boxes(name).Where(Function(b) b IsNot Nothing).Select(Function(b) b.Text).ToArray()
    End Function

    Public Shared Sub Fill(boxes As IEnumerable(Of TextBox), values As IEnumerable(Of String))
        For Each pair In boxes.Zip(values, Function(b, v) New With {b, v})
            pair.b.Text = pair.v
        Next
    End Sub
End Class
