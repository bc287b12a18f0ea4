Imports System.Runtime.InteropServices
Imports System.Drawing.Printing

Public Class PrintTreeview

    <DllImport("user32", EntryPoint:="SendMessageA", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
    Public Shared Function SendMessage(ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As [Object]) As Integer
    End Function

    <DllImport("user32", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
    Public Shared Function GetDC(ByVal hwnd As Integer) As Integer
    End Function

    <DllImport("user32", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
    Public Shared Function ReleaseDC(ByVal hwnd As Integer, ByVal hDC As Integer) As Integer
    End Function

    <DllImport("Gdi32", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
    Public Shared Function CreateCompatibleBitmap(ByVal hDC As Integer, ByVal width As Integer, ByVal height As Integer) As Integer
    End Function

    ''' <summary>
    ''' Shared state written by PrepareTreeImage and read by PrintPage, so PrepareTreeView must run
    ''' before the first PrintPage call. While _nodeHeight is still 0, the Integer Mod in PrintPage
    ''' throws DivideByZeroException.
    ''' </summary>
    Public Shared _controlBitmap As System.Drawing.Bitmap = Nothing
    Private Shared _controlImage As System.Drawing.Image = Nothing
    Private Shared _nodeHeight As Integer = 0
    Private Shared _scrollBarHeight As Integer = 0
    Private Shared _scrollBarWidth As Integer = 0

    ''' <summary>
    ''' Returns the captured picture of every visible node and, as a side effect, records the
    ''' scrollbar sizes and row height that PrintPage uses to slice that picture.
    ''' </summary>
    Public Shared Function PrepareTreeView(ByVal tree As TreeView) As System.Drawing.Image
        ' Call this function first before you call PrintPage function
        PrepareTreeView = PrepareTreeImage(tree)
    End Function

    ''' <summary>
    ''' Draws one slice of the image per call. The slice's source origin comes from
    ''' PrintManager.ImageLastPrintPosition and its size from the page margins. The slice is scaled
    ''' into the margin area, shifted 30 pixels right and TopSpace pixels down. The shared
    ''' PrintManager position and direction are then advanced for the next call.
    ''' </summary>
    Public Shared Sub PrintPage(ByVal TheImage As System.Drawing.Image, ByVal e As PrintPageEventArgs, _
                    Optional ByVal TopSpace As Integer = 0)
        Dim LeftMargin As Integer = 30
        Dim pageBrush As New SolidBrush(Color.Black)
        Try
            ' Set the Graphics to Draw the Image
            Dim pageGraphics As Graphics = e.Graphics
            Dim ImageCanvas As Rectangle = New Rectangle(PrintManager.ImageLastPrintPosition, e.MarginBounds.Size)
            Dim canvas As System.Drawing.Rectangle = e.MarginBounds
            canvas.X += LeftMargin
            canvas.Width -= LeftMargin
            canvas.Y += TopSpace
            canvas.Height -= TopSpace

            ' Make the bitmap translate completely across the Pane
            If ImageCanvas.Height Mod _nodeHeight > 0 Then
                ImageCanvas.Height -= ImageCanvas.Height Mod _nodeHeight
            End If

            ' Print a slice of the Image
            e.Graphics.DrawImage(TheImage, canvas, ImageCanvas, GraphicsUnit.Pixel)

            ' Prepare for the next page. Make sure we haven't hit the end of the document
            If TheImage.Height - _scrollBarHeight > ImageCanvas.Bottom OrElse TheImage.Width - _scrollBarWidth > ImageCanvas.Right Then
                e.HasMorePages = True
            Else
                ' End of TreeView
                PrintManager.PrintingTreeViewNow = False
                ' Records how many image pixels the final slice occupies. For example, an image
                ' 2000 tall with a last slice starting at 1792 gives 208.
                PrintManager.LastImagePositionY = TheImage.Height - ImageCanvas.Top
            End If

            ' Prepare for the Next page
            If PrintManager.ImageCurrentDir = PrintManager.PrintDirection.Horizontal Then
                If ImageCanvas.Right < (TheImage.Width - _scrollBarWidth) Then
                    PrintManager.ImageLastPrintPosition.X += ImageCanvas.Width
                Else
                    PrintManager.ImageLastPrintPosition.X = 0
                    PrintManager.ImageLastPrintPosition.Y += ImageCanvas.Height
                    PrintManager.ImageCurrentDir = PrintManager.PrintDirection.Vertical
                End If
            Else
                If PrintManager.ImageCurrentDir = PrintManager.PrintDirection.Vertical AndAlso ImageCanvas.Right < (TheImage.Width - _scrollBarWidth) Then
                    PrintManager.ImageCurrentDir = PrintManager.PrintDirection.Horizontal
                    PrintManager.ImageLastPrintPosition.X += ImageCanvas.Width
                Else
                    PrintManager.ImageLastPrintPosition.Y += ImageCanvas.Height
                End If
            End If

            ' The flag was cleared above on the last slice, so that slice gets no page number from
            ' this block.
            If PrintManager.PrintingTreeViewNow Then
                PrintManager.PageNumber += 1
                ' Designate pagenumber
                Dim pageText As String = PrintManager.PageNumber.ToString(System.Globalization.NumberFormatInfo.CurrentInfo)
                ' Creating the font for page number
                Dim pageFont As Font = New Font(System.Drawing.FontFamily.GenericSansSerif, 10)
                ' Find out the size of the text based on the font
                Dim textSize As SizeF = pageGraphics.MeasureString(pageText, pageFont)
                ' Now calculate where to print
                Dim pageBounds As Rectangle = e.PageBounds
                ' Horizontally this is the page centre. Vertically it is midway between the bottom
                ' margin and the page edge: with a page bottom of 1100 and a margin bottom of 1000
                ' it gives 1050. The text is then offset by half its measured size so that it is
                ' centred on that point.
                Dim textToPageCenter As PointF = _
                    New PointF(CSng((pageBounds.Width / 2)), CSng(((e.MarginBounds.Bottom) + ((pageBounds.Bottom) - (e.MarginBounds.Bottom)) / 2)))
                Dim position As PointF = _
                    New PointF((textToPageCenter.X - (textSize.Width / 2)), (textToPageCenter.Y - (textSize.Height / 2)))
                ' Draw the pagenumber at the very bottom of the page
                pageGraphics.DrawString(pageText, pageFont, pageBrush, position)
            End If

        Finally
            ' Releasing resources
            If Not (pageBrush Is Nothing) Then
                CType(pageBrush, IDisposable).Dispose()
            End If

        End Try
    End Sub


    ''' <summary>
    ''' Sums the heights and finds the largest right edge of all nodes reachable through
    ''' NextVisibleNode, so children of collapsed nodes are not counted. It then temporarily resizes
    ''' the control to that size, captures it and restores the saved layout. An empty Nodes
    ''' collection makes Nodes(0) throw.
    ''' </summary>
    Private Shared Function PrepareTreeImage(ByVal tree As TreeView) As System.Drawing.Image
        ' Measure the width and height for scrollbar
        _scrollBarWidth = tree.Width - tree.ClientSize.Width
        _scrollBarHeight = tree.Height - tree.ClientSize.Height
        ' Start off with the node height of the root
        tree.Nodes(0).EnsureVisible()
        Dim totalHeight As Integer = tree.Nodes(0).Bounds.Height
        _nodeHeight = totalHeight
        ' Count and add items with maxwidth
        Dim maxWidth As Integer = tree.Nodes(0).Bounds.Right
        Dim current As TreeNode = tree.Nodes(0).NextVisibleNode
        Do Until current Is Nothing
            totalHeight += current.Bounds.Height
            If current.Bounds.Right > maxWidth Then
                maxWidth = current.Bounds.Right
            End If
            current = current.NextVisibleNode
        Loop
        ' Save the properties to restore them after creating the image
        Dim saveHeight As Integer = tree.Height
        Dim saveWidth As Integer = tree.Width
        Dim saveBorder As BorderStyle = tree.BorderStyle
        Dim saveScrollable As Boolean = tree.Scrollable
        Dim saveSelectedNode As TreeNode = tree.SelectedNode
        ' Clearing the selection keeps any selection highlight out of the captured image; the
        ' saved node is restored afterwards.
        tree.SelectedNode = Nothing
        Dim saveDockstyle As System.Windows.Forms.DockStyle = tree.Dock
        'Set properties for creating the image
        tree.Dock = DockStyle.None
        ' Width and Height include the non-client area, so the scrollbar sizes are added back.
        ' This lets the client area fit every visible row and the widest node.
        tree.Height = totalHeight + _scrollBarHeight
        tree.Width = maxWidth + _scrollBarWidth
        tree.BorderStyle = BorderStyle.None
        ' Get the Image (to insert graphics retrieve the Bitmap)
        _controlImage = GetImage(tree.Handle, tree.Width, tree.Height)
        _controlBitmap = GetBitmap(tree.Handle, tree.Width, tree.Height)
        ' restore the treeview properties
        tree.BorderStyle = saveBorder
        tree.Width = saveWidth
        tree.Height = saveHeight
        tree.Dock = saveDockstyle
        tree.Scrollable = saveScrollable
        tree.SelectedNode = saveSelectedNode
        'Show the restored component
        Application.DoEvents()
        Return _controlImage

    End Function


    ''' <summary>
    ''' Finds the managed control behind the handle and renders it into a new bitmap of the
    ''' requested size.
    ''' </summary>
    Private Shared Function GetImage(ByVal handle As IntPtr, ByVal width As Integer, ByVal height As Integer) As System.Drawing.Image
        Dim img As New System.Drawing.Bitmap(width, height)
        Control.FromHandle(handle).DrawToBitmap(img, New Rectangle(0, 0, width, height))
        GetImage = img
    End Function


    ''' <summary>
    ''' Renders the control into a second bitmap, independent of the one GetImage creates.
    ''' </summary>
    Private Shared Function GetBitmap(ByVal handle As IntPtr, ByVal width As Integer, ByVal height As Integer) As System.Drawing.Image
        Dim img As New System.Drawing.Bitmap(width, height)
        Control.FromHandle(handle).DrawToBitmap(img, New Rectangle(0, 0, width, height))
        GetBitmap = img
    End Function

End Class
