' Stand-in for PdfiumViewer, which no registry serves: only the members that Form1 calls,
' rendering through the PDFium library of the package bblanchon.PDFium.Linux.
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' Opens a PDF through the native PDFium library, records each page's size in points, and renders
''' one page into a 32-bit bitmap whose locked memory PDFium paints directly; Load is the only way
''' to build one and Dispose closes the native document.
''' </summary>
Public Enum PdfRenderFlags
    CorrectFromDpi
End Enum

Public Class PdfDocument
    Implements IDisposable

    Private Declare Sub FPDF_InitLibrary Lib "pdfium" ()
    Private Declare Function FPDF_LoadDocument Lib "pdfium" (<MarshalAs(UnmanagedType.LPStr)> path As String, <MarshalAs(UnmanagedType.LPStr)> password As String) As IntPtr
    Private Declare Function FPDF_GetLastError Lib "pdfium" () As Integer
    Private Declare Function FPDF_GetPageCount Lib "pdfium" (document As IntPtr) As Integer
    Private Declare Function FPDF_GetPageSizeByIndex Lib "pdfium" (document As IntPtr, index As Integer, ByRef width As Double, ByRef height As Double) As Integer
    Private Declare Function FPDF_LoadPage Lib "pdfium" (document As IntPtr, index As Integer) As IntPtr
    Private Declare Sub FPDF_ClosePage Lib "pdfium" (page As IntPtr)
    Private Declare Sub FPDF_CloseDocument Lib "pdfium" (document As IntPtr)
    Private Declare Function FPDFBitmap_CreateEx Lib "pdfium" (width As Integer, height As Integer, format As Integer, firstScan As IntPtr, stride As Integer) As IntPtr
    Private Declare Sub FPDFBitmap_FillRect Lib "pdfium" (bitmap As IntPtr, left As Integer, top As Integer, width As Integer, height As Integer, color As UInteger)
    Private Declare Sub FPDF_RenderPageBitmap Lib "pdfium" (bitmap As IntPtr, page As IntPtr, startX As Integer, startY As Integer, sizeX As Integer, sizeY As Integer, rotate As Integer, flags As Integer)
    Private Declare Sub FPDFBitmap_Destroy Lib "pdfium" (bitmap As IntPtr)

    Private Const FPDFBitmap_BGRA As Integer = 4
    Private Const FPDF_ANNOT As Integer = 1

    Private document As IntPtr

    Public ReadOnly Property PageCount As Integer
    ' Width and height of each page in points (1/72 inch).
    Public ReadOnly Property PageSizes As New List(Of SizeF)

    Shared Sub New()
        FPDF_InitLibrary()
    End Sub

    Private Sub New(document As IntPtr)
        Me.document = document
        PageCount = FPDF_GetPageCount(document)
        For index As Integer = 0 To PageCount - 1
            Dim width, height As Double
            FPDF_GetPageSizeByIndex(document, index, width, height)
            PageSizes.Add(New SizeF(CSng(width), CSng(height)))
        Next
    End Sub

    Public Shared Function Load(path As String) As PdfDocument
        Dim document As IntPtr = FPDF_LoadDocument(path, Nothing)
        If document = IntPtr.Zero Then
            Throw New IOException($"Cannot open '{path}' as a PDF (PDFium error {FPDF_GetLastError()}).")
        End If
        Return New PdfDocument(document)
    End Function

    ' Draws the page on white into an image of exactly width by height pixels, or gives Nothing
    ' when the page cannot be loaded.
    Public Function Render(page As Integer, width As Integer, height As Integer, flags As PdfRenderFlags) As Image
        Dim pagePointer As IntPtr = FPDF_LoadPage(document, page)
        If pagePointer = IntPtr.Zero Then Return Nothing
        Dim image As New Bitmap(width, height, PixelFormat.Format32bppArgb)
        Dim bits As BitmapData = image.LockBits(New Rectangle(0, 0, width, height), ImageLockMode.ReadWrite, image.PixelFormat)
        Try
            Dim bitmap As IntPtr = FPDFBitmap_CreateEx(width, height, FPDFBitmap_BGRA, bits.Scan0, bits.Stride)
            FPDFBitmap_FillRect(bitmap, 0, 0, width, height, &HFFFFFFFFUI)
            ' The flags argument is ignored and annotations are always drawn, whereas PdfiumViewer
            ' passes its PdfRenderFlags on to PDFium.
            FPDF_RenderPageBitmap(bitmap, pagePointer, 0, 0, width, height, 0, FPDF_ANNOT)
            FPDFBitmap_Destroy(bitmap)
        Finally
            image.UnlockBits(bits)
            FPDF_ClosePage(pagePointer)
        End Try
        Return image
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If document <> IntPtr.Zero Then FPDF_CloseDocument(document)
        document = IntPtr.Zero
    End Sub
End Class
