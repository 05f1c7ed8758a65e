' Stands in for the maker's imaging library (ZENRATORImaging), which splits multi-page TIFF
' images into one file per page.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO

Namespace ZENRATORImaging

    Public Class TIFFUtility

        ''' <summary>
        ''' Writes each page of sourceFile as a single-page TIFF named
        ''' destinationFolder &amp; docNumber &amp; "-" &amp; page (four digits) &amp; ".tif", numbering
        ''' the pages from firstPage. For example, a 3-page file with docNumber "2015-004567" and
        ''' firstPage 4 gives 2015-004567-0004.tif to 2015-004567-0006.tif. Backslashes in the
        ''' paths are turned into the platform's separator, which changes nothing on Windows. The
        ''' source is released before returning, so the caller may move or delete it.
        ''' </summary>
        Public Sub SplitMultiPageTiff(ByVal sourceFile As String, ByVal docNumber As String, ByVal firstPage As Integer, ByVal destinationFolder As String)
            Dim source As String = sourceFile.Replace("\"c, Path.DirectorySeparatorChar)
            Dim folder As String = destinationFolder.Replace("\"c, Path.DirectorySeparatorChar)
            Dim pageFile As String
            Dim pageCount As Integer

            Using img As Image = Image.FromFile(source)
                pageCount = img.GetFrameCount(FrameDimension.Page)
                For page As Integer = 0 To pageCount - 1
                    img.SelectActiveFrame(FrameDimension.Page, page)
                    pageFile = folder & docNumber & "-" & (firstPage + page).ToString().PadLeft(4, "0"c) & ".tif"
                    ' A copy of the active frame is saved, since saving the source itself writes
                    ' every frame under libgdiplus.
                    Using pageImage As New Bitmap(img)
                        pageImage.Save(pageFile, ImageFormat.Tiff)
                    End Using
                Next
            End Using
        End Sub

    End Class

End Namespace
