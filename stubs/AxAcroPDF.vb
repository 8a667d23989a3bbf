' Stand-in for the PDF reader ActiveX control (there is no COM here). It renders no page:
' it keeps the open file and the current page, and paints them as text.
Namespace AxAcroPDFLib

    Public Class AxAcroPDF
        Inherits Control
        Implements ISupportInitialize

        Private _fileName As String = ""
        Private _page As Integer
        Private _layoutMode As String
        Private _view As String

        Public Property OcxState As AxHost.State

        Public Sub LoadFile(ByVal fileName As String)
            _fileName = fileName
            setCurrentPage(1)
        End Sub

        Public Sub setLayoutMode(ByVal layoutMode As String)
            _layoutMode = layoutMode
        End Sub

        Public Sub setView(ByVal view As String)
            _view = view
        End Sub

        Public Sub setCurrentPage(ByVal n As Integer)
            _page = n
            Text = IO.Path.GetFileName(_fileName) & " page " & _page
            Invalidate()
        End Sub

        Public Sub gotoNextPage()
            setCurrentPage(_page + 1)
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            e.Graphics.DrawString(Text, Font, Brushes.White, 10, 30)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
