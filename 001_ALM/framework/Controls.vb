Imports System.Collections.Specialized
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace THEMEPROCBS

    ' The site's application class (Global.asax inherits it). DateFormat is the date pattern the
    ' pages format dates with.
    Public Class Global_asax
        Inherits HttpApplication

        ''' <summary>
        ''' Shared, so one pattern serves every page and request in the application; day comes
        ''' before month, and the year has four digits.
        ''' </summary>
        Public Shared DateFormat As String = "dd/MM/yyyy"

    End Class

    ' A grid of rows kept as XML, <GRID><ROW><Column>value</Column>..</ROW>..</GRID>. The rows
    ' travel in a hidden field named after the control, so rows added in the browser come back
    ' on the postback.
    Public Class Grid
        Inherits WebControl
        Implements IPostBackDataHandler

        ''' <summary>
        ''' Kept in ViewState, so the rows survive a postback even when the hidden field is not
        ''' posted; it reads as "" when never set. Render writes it into the hidden field, and
        ''' LoadPostData replaces it with what the browser sends back.
        ''' </summary>
        Public Property GetGridXml() As String
            Get
                Return If(CStr(ViewState("GridXml")), "")
            End Get
            Set(ByVal Value As String)
                ViewState("GridXml") = Value
            End Set
        End Property

        ''' <summary>
        ''' Like GetGridXml, this and GetDelRows are held in ViewState and read as "" until set;
        ''' ClearGrid empties them along with the rows.
        ''' </summary>
        Public Property GetTotXml() As String
            Get
                Return If(CStr(ViewState("TotXml")), "")
            End Get
            Set(ByVal Value As String)
                ViewState("TotXml") = Value
            End Set
        End Property

        Public Property GetDelRows() As String
            Get
                Return If(CStr(ViewState("DelRows")), "")
            End Get
            Set(ByVal Value As String)
                ViewState("DelRows") = Value
            End Set
        End Property

        ''' <summary>
        ''' The row count reads 0 until set; LoadPostData recounts it from the posted XML.
        ''' </summary>
        Public Property GetRecCnt() As Integer
            Get
                Return If(ViewState("RecCnt") Is Nothing, 0, CInt(ViewState("RecCnt")))
            End Get
            Set(ByVal Value As Integer)
                ViewState("RecCnt") = Value
            End Set
        End Property

        ''' <summary>
        ''' After this, the next Render writes an empty hidden field and a table with no rows.
        ''' </summary>
        Public Sub ClearGrid()
            GetGridXml = ""
            GetTotXml = ""
            GetDelRows = ""
            GetRecCnt = 0
        End Sub

        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            ' Registering on every render asks the page to call LoadPostData on the next postback,
            ' which is how edits made in the browser reach GetGridXml.
            If Not Page Is Nothing Then Page.RegisterRequiresPostBack(Me)
        End Sub

        Public Function LoadPostData(ByVal postDataKey As String, ByVal postCollection As NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            ' If the field is absent from the post, the ViewState copy stays as it was.
            If postCollection(UniqueID) Is Nothing Then Return False
            GetGridXml = postCollection(UniqueID)
            ' The count follows the posted rows. For example,
            ' "<GRID><ROW>..</ROW><ROW>..</ROW></GRID>" gives 2.
            GetRecCnt = FnRows().Count
            ' Returning False means the page never calls RaisePostDataChangedEvent, which is why
            ' that method is empty.
            Return False
        End Function

        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
        End Sub

        Private Function FnRows() As XmlNodeList
            Dim XDoc As New XmlDocument
            ' An empty string is loaded as "<GRID/>" and so yields no rows; text that is not
            ' well-formed XML makes LoadXml throw.
            XDoc.LoadXml(If(GetGridXml = "", "<GRID/>", GetGridXml))
            Return XDoc.SelectNodes("GRID/ROW")
        End Function

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            ' The hidden input comes first and is named UniqueID, so the page posts it back under
            ' the key that LoadPostData looks up.
            writer.AddAttribute(HtmlTextWriterAttribute.Type, "hidden")
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
            writer.AddAttribute(HtmlTextWriterAttribute.Value, GetGridXml)
            writer.RenderBeginTag(HtmlTextWriterTag.Input)
            writer.RenderEndTag()
            ' Attributes apply to the next begin tag, so the control's own ID and style go on the
            ' table and not on the hidden input.
            AddAttributesToRender(writer)
            writer.RenderBeginTag(HtmlTextWriterTag.Table)
            Dim blnHead As Boolean = False
            For Each XRow As XmlNode In FnRows()
                ' The header is built from the element names of the first ROW only. A later row
                ' with other or extra elements still writes one cell per element.
                If Not blnHead Then
                    writer.RenderBeginTag(HtmlTextWriterTag.Tr)
                    For Each XCol As XmlNode In XRow.ChildNodes
                        writer.RenderBeginTag(HtmlTextWriterTag.Th)
                        ' Names and values are HTML-encoded, so text holding "<" or "&" shows as
                        ' text.
                        writer.WriteEncodedText(XCol.Name)
                        writer.RenderEndTag()
                    Next
                    writer.RenderEndTag()
                    blnHead = True
                End If
                writer.RenderBeginTag(HtmlTextWriterTag.Tr)
                For Each XCol As XmlNode In XRow.ChildNodes
                    writer.RenderBeginTag(HtmlTextWriterTag.Td)
                    writer.WriteEncodedText(XCol.InnerText)
                    writer.RenderEndTag()
                Next
                writer.RenderEndTag()
            Next
            writer.RenderEndTag()
        End Sub

    End Class

End Namespace

Namespace TTtext.FRW

    ' A text box whose text can be read as a number ("" reads as 0; group commas are ignored).
    Public Class TTtext
        Inherits TextBox

        Public ReadOnly Property NumericValue() As Double
            Get
                ' Text made only of spaces also reads as 0.
                If Trim(Text) = "" Then Return 0
                ' For example, "1,234.50" becomes 1234.5. Text that is not a number after the
                ' commas are removed makes CDbl throw an InvalidCastException.
                Return CDbl(Replace(Text, ",", ""))
            End Get
        End Property

    End Class

End Namespace
