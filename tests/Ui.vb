Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives Form1 as a user would, on a UI thread of its own: opens it as the program does, raises
''' its controls' events, waits for its background work and answers its message boxes.
''' </summary>
Public Class Ui
    Public ReadOnly Messages As New List(Of String)
    ''' <summary>What the next message boxes are answered.</summary>
    Public Answer As DialogResult = DialogResult.OK
    Public Form As OutlookAttachment.Form1
    Private ReadOnly watcher As New Windows.Forms.Timer With {.Interval = 50}

    Public Shared Function Setting(ByVal name As String) As String
        Return OutlookAttachment.VBFunctions.GetScalar("SELECT dbo.udf_AsistValue(2305696,'" & name & "',2)")
    End Function

    Public Shared ReadOnly Property MailFolder As String
        Get
            Return Setting("AttachmentPath")
        End Get
    End Property

    Private Shared ReadOnly work As New Concurrent.BlockingCollection(Of Action)
    Private Shared uiThread As Thread

    ''' <summary>
    ''' Runs body on the one STA thread that serves as the program's UI thread for every test (Mono's
    ''' Windows Forms posts background work's completion to the first UI thread).
    ''' </summary>
    Public Shared Sub Run(ByVal body As Action(Of Ui))
        If uiThread Is Nothing Then
            uiThread = New Thread(Sub()
                                      For Each action In work.GetConsumingEnumerable()
                                          action()
                                      Next
                                  End Sub)
            uiThread.IsBackground = True
            uiThread.SetApartmentState(ApartmentState.STA)
            uiThread.Start()
        End If
        Dim failure As ExceptionDispatchInfo = Nothing
        Dim finished As New ManualResetEventSlim()
        work.Add(Sub()
                     Dim ui As New Ui
                     Try
                         body(ui)
                     Catch ex As Exception
                         failure = ExceptionDispatchInfo.Capture(ex)
                     Finally
                         ui.watcher.Stop()
                         If ui.Form IsNot Nothing Then ui.Form.Dispose()
                         finished.Set()
                     End Try
                 End Sub)
        finished.Wait()
        If failure IsNot Nothing Then failure.Throw()
    End Sub

    ''' <summary>Empties the mail folder and puts the given files (name, bytes) in it.</summary>
    Public Shared Sub Mail(ByVal ParamArray files As Object())
        For Each old In Directory.GetFiles(MailFolder)
            File.Delete(old)
        Next
        For i = 0 To files.Length - 1 Step 2
            File.WriteAllBytes(MailFolder & CStr(files(i)), CType(files(i + 1), Byte()))
        Next
    End Sub

    ''' <summary>Makes and shows Form1 as the program does, which loads it.</summary>
    Public Function Open() As OutlookAttachment.Form1
        AddHandler watcher.Tick, AddressOf AnswerMessageBoxes
        watcher.Start()
        Form = New OutlookAttachment.Form1()
        Form.Show()
        Pump(300)
        Return Form
    End Function

    Private Sub AnswerMessageBoxes(ByVal sender As Object, ByVal e As EventArgs)
        For Each box As Form In Application.OpenForms.Cast(Of Form)().ToList()
            Dim text = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            If text Is Nothing OrElse box.DialogResult <> DialogResult.None Then Continue For
            Messages.Add(CStr(text.GetValue(box)))
            box.DialogResult = Answer
        Next
    End Sub

    Public Sub Pump(ByVal milliseconds As Integer)
        Dim until = DateTime.Now.AddMilliseconds(milliseconds)
        While DateTime.Now < until
            Application.DoEvents()
            Thread.Sleep(10)
        End While
    End Sub

    ''' <summary>Lets the form work until condition holds, failing after 30 seconds.</summary>
    Public Sub WaitFor(ByVal condition As Func(Of Boolean), ByVal what As String)
        Dim until = DateTime.Now.AddSeconds(30)
        While Not condition()
            If DateTime.Now > until Then Assert.Fail("Timed out waiting for " & what & "; messages: " & String.Join(" | ", Messages))
            Application.DoEvents()
            Thread.Sleep(10)
        End While
        Pump(100)
    End Sub

    ''' <summary>Raises a control's event as Windows would, through its protected On... method.</summary>
    Public Shared Sub Raise(ByVal target As Object, ByVal method As String, ByVal args As EventArgs)
        target.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {args.GetType()}, Nothing).Invoke(target, {args})
    End Sub

    ''' <summary>Types Enter into a text box.</summary>
    Public Shared Sub PressEnter(ByVal box As TextBox)
        Raise(box, "OnKeyPress", New KeyPressEventArgs(ControlChars.Cr))
    End Sub

    ''' <summary>Selects and checks an item of a checked list by its text, as a click on it does.</summary>
    Public Shared Sub Check(ByVal list As CheckedListBox, ByVal item As String)
        list.SelectedIndex = list.Items.IndexOf(item)
        list.SetItemChecked(list.SelectedIndex, True)
    End Sub

    Public Shared Sub Sql(ByVal statement As String)
        Assert.True(New OutlookAttachment.DBUtil().ExecuteSQL(statement), statement)
    End Sub

    Public Shared Function Rows(ByVal query As String) As DataRowCollection
        Return New OutlookAttachment.DBUtil().OpenDataTable(query).Rows
    End Function

    ''' <summary>A shipment file opened today in department AI, for importer C100 unless told.</summary>
    Public Shared Sub Shipment(ByVal number As Long, ByVal waybill As String, Optional ByVal importer As String = "C100", Optional ByVal waybillType As String = "HO")
        Sql(String.Format("INSERT INTO Tbl_002_Shipment (ShipmentNumber, OpenDate, Department, WaybillType, WaybillNumber, ImporterCode, portoforigin) " &
                          "VALUES ({0}, getdate(), 'AI', '{3}', '{1}', '{2}', 'JFK')", number, waybill, importer, waybillType))
    End Sub

    ''' <summary>A PDF of the given number of empty pages.</summary>
    Public Shared Function Pdf(ByVal pages As Integer) As Byte()
        Dim objects As New List(Of String) From {"<< /Type /Catalog /Pages 2 0 R >>",
            "<< /Type /Pages /Kids [" & String.Join(" ", Enumerable.Range(3, pages).Select(Function(i) i & " 0 R")) & "] /Count " & pages & " >>"}
        For i = 1 To pages
            objects.Add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 200 " & (100 + i) & "] >>")
        Next
        Dim document As New System.Text.StringBuilder("%PDF-1.4" & vbLf)
        Dim offsets As New List(Of Integer)
        For i = 0 To objects.Count - 1
            offsets.Add(document.Length)
            document.Append((i + 1) & " 0 obj" & vbLf & objects(i) & vbLf & "endobj" & vbLf)
        Next
        Dim xref = document.Length
        document.Append("xref" & vbLf & "0 " & (objects.Count + 1) & vbLf & "0000000000 65535 f " & vbLf)
        offsets.ForEach(Sub(o) document.Append(o.ToString("D10") & " 00000 n " & vbLf))
        document.Append("trailer" & vbLf & "<< /Size " & (objects.Count + 1) & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & xref & vbLf & "%%EOF" & vbLf)
        Return System.Text.Encoding.ASCII.GetBytes(document.ToString())
    End Function

    ''' <summary>The page heights of a PDF made by Pdf, in order: 100 + the page's number there.</summary>
    Public Shared Function PageHeights(ByVal pdf As Byte()) As Integer()
        Return Text.RegularExpressions.Regex.Matches(Text.Encoding.ASCII.GetString(pdf), "/MediaBox \[0(?:\.0)? 0(?:\.0)? 200(?:\.0)? (\d+)(?:\.0)?\]").Cast(Of Text.RegularExpressions.Match)().Select(Function(m) CInt(m.Groups(1).Value)).ToArray()
    End Function
End Class
