' Holds the template parts that OnApplyTemplate fetches by name and that DrawMerge, DrawBrush and
' the export methods draw into.
Imports System.Windows

''' <summary>
'''  ImageMergePreview
''' </summary>
Partial Public Class ImageMergePreview


#Region " Fields "

	Dim myCanvasAll As System.Windows.Controls.Canvas
	Dim myImgSource As Controls.Image
	Dim myImgMerge As Controls.Image
	Dim myImgWatermark As Controls.Image
	Dim myImgWatermark2 As Controls.Image
	Dim myBtnExport As Controls.Button

#End Region ' Fields


#Region " Methods "

#End Region ' Methods


End Class
