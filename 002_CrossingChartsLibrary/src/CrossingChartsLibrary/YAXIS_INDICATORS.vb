#Region " Imports "
Imports System
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Text
Imports System.Drawing.Drawing2D
Imports Microsoft.VisualBasic
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging


Imports CrossingChartsLibrary.CrossingChartsSchema
#End Region

Namespace CrossingChartsLibrary
#Region " YAXIS_INDICATORS "
    ''' <summary>
    ''' Class use to create especial Y-Axis indicators in Cartesian Charts.
    ''' This class can be used to show especial values in Y-Axis Labels.
    ''' </summary>

    Public Class YAXIS_INDICATORS

        ''' <summary>
        ''' Every instance starts with its own font and pen and these defaults; Value stays 0 until
        ''' set.
        ''' </summary>
        Public Caption As String = "Indicator1"
        Public CaptionColor As Color = Color.Blue
        Public CaptionBackColor As Color = Color.Yellow
        Public CaptionFont As Font = New Font("Arial", 8)
        Public CaptionStyle As STYLECAPTION = STYLECAPTION.STYLECAPTION_ROUNDED_SQUARE
        Public Value As Single
        Public LineStyle As Pen = New Pen(Color.Red, 2)

    End Class
#End Region

End Namespace
