' Draws a button-like control with a rounded-rectangle border in stored colors. Paint and Resize
' both call Redraw. Redraw clears the surface with the stored back color, then outlines it with
' four corner arcs joined by four straight lines. Setting BorderColor invalidates the control, so
' the next Paint uses the new color.
Option Strict On
Option Explicit On

Imports System.Windows.Forms
Imports System.Drawing.Drawing2D

Namespace CoolControls
Public Class StarcraftButton

    Private mAutoSyncColors As Boolean = True
    ''' <summary>
    ''' Fill color for Redraw; the inherited BackColor is not read there.
    ''' </summary>
    Private mBackColor As Color = SystemColors.Control
    Private mBorderColor As Color = SystemColors.ControlDark
    Private mFocusForeColor As Color
    Private mFocusBackColor As Color
    Private mFocusBorderColor As Color
    Private mActiveForeColor As Color
    Private mActiveBackColor As Color
    Private mActiveBorderColor As Color
    Private mShowFocus As Boolean

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        SyncColors()
    End Sub

    Private Sub SyncColors()
    End Sub

    Private Sub Redraw()
        Dim MyGraphics As Graphics

        Dim Border As Color = mBorderColor
        Dim Back As Color = mBackColor
        Dim MyText As Color = Me.ForeColor

        ' Each corner arc is drawn in a square of 2 * Radius = 20 pixels.
        Dim Radius As Integer = 10
        Dim PenWidth As Integer = 1

        Dim MyPen As Pen

        MyGraphics = Me.CreateGraphics()
        MyPen = New Pen(Border, PenWidth)
        MyPen.StartCap = System.Drawing.Drawing2D.LineCap.Round
        MyPen.EndCap = System.Drawing.Drawing2D.LineCap.Round

        ' Fills the whole surface first, so each pass draws the border over a fresh background.
        MyGraphics.Clear(Back)

        ' With pen width 1, PenWidth \ 2 is 0 and the size shrinks by 1, so Right and Bottom land
        ' on the last pixel inside the control.
        Dim MyRec As Rectangle = New Rectangle(PenWidth \ 2, PenWidth \ 2, Me.Width - PenWidth, Me.Height - PenWidth)

        ' For a 75x23 control MyRec is 0,0,74,22, so this arc runs from (0,10) to (10,0), and the
        ' next one sweeps from (74,10) back to (64,0).
        MyGraphics.DrawArc(MyPen, MyRec.Left, MyRec.Top, Radius * 2, Radius * 2, 180, 90)
        MyGraphics.DrawArc(MyPen, MyRec.Right - Radius * 2, MyRec.Top, Radius * 2, Radius * 2, 0, -90)
        MyGraphics.DrawArc(MyPen, MyRec.Left, MyRec.Bottom - Radius * 2, Radius * 2, Radius * 2, 180, -90)
        MyGraphics.DrawArc(MyPen, MyRec.Right - Radius * 2, MyRec.Bottom - Radius * 2, Radius * 2, Radius * 2, 0, 90)

        ' Each edge joins two arc ends; in the 75x23 case the top line spans x = 10 to 64.
        MyGraphics.DrawLine(MyPen, MyRec.Left + Radius, MyRec.Top, MyRec.Right - Radius, MyRec.Top)
        MyGraphics.DrawLine(MyPen, MyRec.Left + Radius, MyRec.Bottom, MyRec.Right - Radius, MyRec.Bottom)
        MyGraphics.DrawLine(MyPen, MyRec.Left, MyRec.Top + Radius, MyRec.Left, MyRec.Bottom - Radius)
        MyGraphics.DrawLine(MyPen, MyRec.Right, MyRec.Top + Radius, MyRec.Right, MyRec.Bottom - Radius)

        MyPen.Dispose()
        MyGraphics.Dispose()
    End Sub

    <System.ComponentModel.Category("Appearance"), _
     System.ComponentModel.Description("Sets or retrieves the color used for the control's border.")> _
    Property BorderColor() As Color
        Get
            Return mBorderColor
        End Get
        Set(ByVal Value As Color)
            mBorderColor = Value
            ' Invalidate raises Paint, which redraws the border in the new color.
            Me.Invalidate()
        End Set
    End Property

    Private Sub StarcraftButton_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Redraw()
    End Sub

    ''' <summary>
    ''' Redraw takes the border rectangle from Width and Height, so it runs again after each size
    ''' change.
    ''' </summary>
    Private Sub StarcraftButton_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Redraw()
    End Sub
End Class
End Namespace
