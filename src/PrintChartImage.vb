Imports System.Globalization
Imports System.Runtime.InteropServices

''' <summary>
''' Screen capture by simulated key presses, and page-by-page printing of one composite chart
''' image.
''' </summary>
Friend Class PrintChartImage
#Region " Dll Declarations"
	Private Declare Sub keybd_event Lib "user32" (ByVal bVk As Byte, ByVal bScan As Byte, ByVal dwFlags As Integer, ByVal dwExtraInfo As Integer)
	Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As Object) As Integer
	Declare Function GetDC Lib "user32" (ByVal hwnd As Integer) As Integer
	Declare Function ReleaseDC Lib "user32" (ByVal hwnd As Integer, ByVal hDC As Integer) As Integer
	Declare Function CreateCompatibleBitmap Lib "Gdi32" (ByVal hDC As Integer, ByVal width As Integer, ByVal height As Integer) As Integer
#End Region
#Region " Constants"
	Const KEYEVENTF_KEYUP As Short = &H2S
	Const VK_SNAPSHOT As Short = &H2CS
	Const VK_MENU As Short = &H12S
#End Region
	''' <summary>
	''' 0 means the OS version has not been read yet. It is read once and then cached.
	''' </summary>
	Private Shared OsMajorVersion As Integer = 0

	Public Shared Sub CopyScreen()
		Dim os As System.OperatingSystem
		Dim v As System.Version

		' Copy entire screen
		If OsMajorVersion = 0 Then
			os = System.Environment.OSVersion
			v = os.Version
			OsMajorVersion = v.Major
		End If
		' On major version 5 and above, a scan code of 0 with PrintScreen copies the whole
		' screen.
		If OsMajorVersion > 4 Then
			keybd_event(VK_SNAPSHOT, 0, 0, 0)
		Else
			keybd_event(VK_SNAPSHOT, 1, 0, 0)
		End If
	End Sub
	Public Shared Sub CopyActiveWindow()
		Dim os As System.OperatingSystem
		Dim v As System.Version

		' Copy the active window only
		If OsMajorVersion = 0 Then
			os = System.Environment.OSVersion
			v = os.Version
			OsMajorVersion = v.Major
		End If
		' On major version 5 and above, a scan code of 1 copies only the active window. Older
		' systems need Alt held around the PrintScreen press, released in reverse order.
		If OsMajorVersion > 4 Then
			keybd_event(VK_SNAPSHOT, 1, 0, 0)
		Else
			' This is how it was done in Win95.  May not
			' work in Win98.
			keybd_event(VK_MENU, 0, 0, 0)
			keybd_event(VK_SNAPSHOT, 0, 0, 0)
			keybd_event(VK_SNAPSHOT, 0, KEYEVENTF_KEYUP, 0)
			keybd_event(VK_MENU, 0, KEYEVENTF_KEYUP, 0)
		End If
	End Sub
	Private Shared _controlImage As Image = Nothing
	Shared _nodeHeight As Integer = 0
	Shared _scrollBarHeight As Integer = 0
	Shared _scrollBarWidth As Integer = 0

       Public Shared Function PrepareChartImage(ByRef FormWhichIsImage As FormPrintImage, ByVal logPixel As Integer) As Image

           ' The image is taken at this fixed size, so page slicing depends on it: it fits the width
           ' between the default margins of A4 (627) as well as of Letter (650).
           FormWhichIsImage.Size = New Size(627, 177)
           FormWhichIsImage.Show()
           FormWhichIsImage.BringToFront()
           FormWhichIsImage.Activate()

           Return FormWhichIsImage.GetChartImage

       End Function

       ''' <summary>
       ''' Prints one page-sized slice of the image, starting at
       ''' PrintManager.ImageLastPrintPosition, and then moves that position on for the next page.
       ''' </summary>
       Public Shared Sub PrintPage(ByVal TheImage As Image, _
                                   ByVal e As System.Drawing.Printing.PrintPageEventArgs, _
                                   Optional ByVal TopSpace As Integer = 0)
           ' /*
           ' * This routine handles the Image output of all the form variable charts.
           ' * TheImage contains the composite of all the chart variables over the dataset.
           ' * It is advantageous to print the image rather than have a problem
           ' * repainting the screen overand over.
           ' * Also, it preserves the position of the vertical hair line that is often
           ' * used to mark a feature at a particular place on the chart.
           ' *
           ' */

           Dim leftDeadSpace As Integer = 30

           Dim textBrush As Brush = New SolidBrush(Color.Black)
           Try
               Dim g As Graphics = e.Graphics
               ' The source slice has the margin size in image pixels, so each page shows an
               ' unscaled part of the image.
               Dim rectSrc As New Rectangle(PrintManager.ImageLastPrintPosition, e.MarginBounds.Size)

               ' TopSpace is removed from both rectangles so that their heights still match.
               rectSrc.Height -= TopSpace
               Dim rectDest As Rectangle = e.MarginBounds
               ' The slice is shifted right by 30 pixels to leave space at the left edge.
               rectDest.X += leftDeadSpace
               rectDest.Y += TopSpace
               rectDest.Height -= TopSpace
               rectDest.Width -= leftDeadSpace

               'This function takes in the windows coordinates of the image at printing time
               '(corresponds to what actually touches the screen. Then, it computes the image
               'coordinates which is a composite of ALL the variable charts - both curr
               'ently in view and some currently out of view
               '
               g.DrawImage(TheImage, rectDest, rectSrc, GraphicsUnit.Pixel)


               ' /*
               ' * You need to figure out when you have reached the end of the printing page.
               ' * The PrintImage needs to know where to start print from once the current page
               ' * is electorn-ed off.
               ' *
               ' * Here we are trying to see if the source rectangle we have passed to the
               ' * DrawImage function above is actually lower and to the right of the
               ' * Image we had passed.
               ' *
               ' * There are two possibilities for ending at the bottom right hand corner of
               ' * the Image - like the End key on PC keyboard.
               ' * 1. That we had started printing from the top and now reach the bottom of image
               ' *   (a) when the layout is such that we are in a linear layout in the vertical
               ' *       direction. The rectSrc.Right will not be less than the Image.Width for
               ' *       reasons stated below.
               ' *   (b) when the layout is such that we break from vertical layout and go
               ' *       horizontal. It is possible that the rectSrc.Right will still be less
               ' *       than Image.Width. This is why, I have the code in both the routines
               ' *       below, whereas in the case (1) above, there is no need to check in the
               ' *       third conditional.
               ' * 2. That we had started printing from the left and now reach the right most   
               ' *   edge of the image.

               If Not (rectSrc.Bottom >= TheImage.Height - _scrollBarHeight AndAlso rectSrc.Right >= TheImage.Width - _scrollBarWidth) Then
                   ' Printing ends only when the slice reaches both the bottom and the right
                   ' edge.
                   e.HasMorePages = True
               Else
                   PrintManager.PrintingChartImageNow = False
                   ' This is the height used on the last page. For example, an image 2000 high
                   ' whose last slice starts at 1800 gives 200.
                   PrintManager.LastImagePositionY = TheImage.Height - rectSrc.Top
               End If

               ' /*
               ' * Update the HDC to send the next page's origin to the printer driver:
               ' * We start with a premise of starting from the top left corner and try to
               ' * move horizontally to the right.
               ' * We should have a Graphics Object that has a coordinates not less than 0
               ' * and not greater than the current coordinates on the Page.
               ' * Since we move from left to right and from top to bottom, we will not
               ' * have a problem encountering the left and top margins as in manual print.
               ' */
               If PrintManager.ImageCurrentDir = PrintManager.PrintDirection.Horizontal Then
                   ' /*
                   ' *If the Destination Image's right edge is to the LEFT of the page'd right margin
                   ' *And its left edge is greater than zero, so we can move towards the left,
                   ' *Then continue progressing to the right.
                   ' */
                   If rectSrc.Right < TheImage.Width - _scrollBarWidth Then
                       ' The next slice starts where this one ends. With X at 0 and width 750, the
                       ' next X is 750.
                       PrintManager.ImageLastPrintPosition.X += rectSrc.Width

                       ' /*
                       ' * When we reach the end of the page we could have still more image to
                       ' * print. If we droped to the bottom, we queue up the Horizontal
                       ' * printing to orient it 0 - to start from the left.
                       ' */
                   Else '/* Destination Bitmap is right edge of the page margin */
                       ' At the right edge the position goes back to the left edge and down one
                       ' row, and then switches to Vertical.
                       PrintManager.ImageLastPrintPosition.X = 0 ' /* Indicate the start of the next page to start at the left margin */
                       PrintManager.ImageLastPrintPosition.Y += rectSrc.Height
                       PrintManager.ImageCurrentDir = PrintManager.PrintDirection.Vertical
                   End If
               ElseIf PrintManager.ImageCurrentDir = PrintManager.PrintDirection.Vertical AndAlso rectSrc.Right < TheImage.Width - _scrollBarWidth Then
                   ' /*
                   ' *If the Destination Image's right edge is to the LEFT of the page margin
                   ' *And its left edge is greater than zero, so we can move towards the left,
                   ' *Then continue progressing DOWN.
                   ' */
                   PrintManager.ImageCurrentDir = PrintManager.PrintDirection.Horizontal
                   ' A Vertical step with image still to the right switches back to moving right.
                   PrintManager.ImageLastPrintPosition.X += rectSrc.Width
               Else
                   PrintManager.ImageLastPrintPosition.Y += rectSrc.Height
               End If

               ' The flag is cleared above on the final slice, so that page gets no number.
               If PrintManager.PrintingChartImageNow Then

                   PrintManager.PageNumber += 1
                   Dim pageString As String = PrintManager.PageNumber.ToString(NumberFormatInfo.CurrentInfo)
                   Dim pageFont As New Font(FontFamily.GenericSansSerif, 10)
                   Try
                       Dim pageStringSize As SizeF = g.MeasureString(pageString, pageFont)
                       ' The number is centred in the bottom margin. With a page bottom of 1100
                       ' and a margin bottom of 1000, the y position is 1050.
                       Dim pageCenter As New PointF(e.PageBounds.Width / 2, e.MarginBounds.Bottom + (e.PageBounds.Bottom - e.MarginBounds.Bottom) / 2)
                       Dim pageStringPosition As New PointF(pageCenter.X - pageStringSize.Width / 2, pageCenter.Y - pageStringSize.Height / 2)
                       g.DrawString(pageString, pageFont, textBrush, pageStringPosition)

                   Finally
                       If Not pageFont Is Nothing Then pageFont.Dispose()
                   End Try
               End If
           Finally
               ' The brush is disposed even when drawing throws.
               If Not textBrush Is Nothing Then textBrush.Dispose()
           End Try
       End Sub
   End Class
