' Stand-in for Telerik's RadUpload, RadDatePicker, script/style managers and progress controls: only the members
' this application calls.
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO

Namespace Telerik.Web.UI
    ' Managers and progress display: nothing to render here.
    Public Class RadStyleSheetManager
        Inherits Control
        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
        End Sub
    End Class
    Public Class RadScriptManager
        Inherits Control
        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
        End Sub
    End Class
    Public Class RadProgressManager
        Inherits Control
        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
        End Sub
    End Class
    Public Class RadProgressArea
        Inherits Control
        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
        End Sub
    End Class

    Public Class UploadedFile
        Private ReadOnly f As HttpPostedFile
        Friend Sub New(ByVal f As HttpPostedFile)
            Me.f = f
        End Sub
        Public ReadOnly Property FileName As String
            Get
                Return Path.GetFileName(f.FileName)
            End Get
        End Property
        Public Sub SaveAs(ByVal FileName As String)
            SaveAs(FileName, True)
        End Sub
        Public Sub SaveAs(ByVal FileName As String, ByVal Overwrite As Boolean)
            If Not Overwrite AndAlso File.Exists(FileName) Then Throw New IOException("File exists: " & FileName)
            f.SaveAs(FileName)
        End Sub
    End Class

    Public Class UploadedFileCollection
        Inherits ObjectModel.ReadOnlyCollection(Of UploadedFile)
        Friend Sub New(ByVal l As IList(Of UploadedFile))
            MyBase.New(l)
        End Sub
    End Class

    ' A file input named <UniqueID>$file0; UploadedFiles holds the non-empty files posted under that name.
    Public Class RadUpload
        Inherits WebControl
        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Div)
        End Sub

        Public ReadOnly Property UploadedFiles As UploadedFileCollection
            Get
                Dim l As New List(Of UploadedFile), fs As HttpFileCollection = HttpContext.Current.Request.Files
                For i As Integer = 0 To fs.Count - 1
                    If fs.AllKeys(i).StartsWith(UniqueID & "$file") AndAlso Len(fs(i).FileName) > 0 Then l.Add(New UploadedFile(fs(i)))
                Next
                Return New UploadedFileCollection(l)
            End Get
        End Property

        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            If Page.Form IsNot Nothing Then Page.Form.Enctype = "multipart/form-data"
        End Sub

        Protected Overrides Sub RenderContents(ByVal w As HtmlTextWriter)
            w.Write("<input type=""file"" id=""" & ClientID & "file0"" name=""" & UniqueID & "$file0"" /><br />")
        End Sub
    End Class

    ' The picker's date, exposed again as DateInput.SelectedDate.
    Public Class DateInput
        Private ReadOnly Owner As RadDatePicker
        Friend Sub New(ByVal Owner As RadDatePicker)
            Me.Owner = Owner
        End Sub
        Public Property SelectedDate As Date?
            Get
                Return Owner.SelectedDate
            End Get
            Set(ByVal value As Date?)
                Owner.SelectedDate = value
            End Set
        End Property
    End Class

    ' A text box holding SelectedDate written as "d MMM yyyy" (read back in that format, or any date text).
    <ParseChildren(True), PersistChildren(False)>
    Public Class RadDatePicker
        Inherits WebControl
        Implements IPostBackDataHandler
        Private ReadOnly _input As DateInput
        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Input)
            _input = New DateInput(Me)
        End Sub
        Private Const DateFormat As String = "d MMM yyyy"
        Public Property SelectedDate As Date?
            Get
                Return ViewState("D")
            End Get
            Set(ByVal value As Date?)
                ViewState("D") = value
            End Set
        End Property
        <PersistenceMode(PersistenceMode.InnerProperty)> Public ReadOnly Property DateInput As DateInput
            Get
                Return _input
            End Get
        End Property
        Protected Overrides Sub AddAttributesToRender(ByVal w As HtmlTextWriter)
            ' Renders only a plain text box, whereas Telerik's RadDatePicker also renders a date
            ' input and a popup calendar.
            w.AddAttribute(HtmlTextWriterAttribute.Type, "text")
            w.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
            If SelectedDate.HasValue Then w.AddAttribute(HtmlTextWriterAttribute.Value, SelectedDate.Value.ToString(DateFormat, CultureInfo.InvariantCulture))
            MyBase.AddAttributesToRender(w)
        End Sub
        Public Function LoadPostData(ByVal postDataKey As String, ByVal postCollection As Specialized.NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            Dim s As String = Trim(postCollection(postDataKey)), d As Date, Old As Date? = SelectedDate
            If s = "" Then
                SelectedDate = Nothing
            ElseIf DateTime.TryParseExact(s, DateFormat, CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces, d) OrElse Date.TryParse(s, d) Then
                SelectedDate = d
            End If
            Return Not Nullable.Equals(Old, SelectedDate)
        End Function
        ''' <summary>
        ''' Empty, and the class has no SelectedDateChanged event, whereas Telerik's RadDatePicker
        ''' raises one when the posted date changes.
        ''' </summary>
        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
        End Sub
    End Class
End Namespace
