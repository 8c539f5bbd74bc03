Imports System.Drawing.Drawing2D

''' <summary>
''' Half-transparent borderless form whose visible area createShadow cuts down to a band along its
''' right and bottom edges, so it can act as its owner's drop shadow.
''' </summary>
Public Class frmShadow
    Private m_width As Integer = 0
    Private m_height As Integer = 0
    Private m_color As Color

    Public Sub New(ByVal owner As Control)
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.Opacity = 0.5
        Me.FormBorderStyle = FormBorderStyle.None
        Me.Owner = owner
    End Sub
    Public Property shwidth() As Integer
        Get
            Return m_width
        End Get
        Set(ByVal Value As Integer)
            ' Adds 5 pixels so the band reaches past the shadowed size; a value of 100 gives a
            ' form width of 105.
            m_width = Value + 5
            Me.Width = m_width
        End Set
    End Property

    Public Property shheight() As Integer
        Get
            Return m_height
        End Get
        Set(ByVal Value As Integer)
            m_height = Value + 5
            Me.Height = m_height
        End Set
    End Property
    Public Property shcolor() As Color
        Get
            Return m_color
        End Get
        Set(ByVal Value As Color)
            m_color = Value
            Me.BackColor = m_color
        End Set
    End Property


    ''' <summary>
    ''' shwidth and shheight must be set first; while both are 0 the region is empty.
    ''' </summary>
    Public Sub createShadow()

        Dim myRegion As New Region(New Rectangle(0, 0, m_width, m_height))
        Dim myPath As New GraphicsPath()
        Dim leftEndArc As New GraphicsPath()
        Dim cornerArc As New GraphicsPath()
        Dim topEndArc As New GraphicsPath()
        ' Outline of the L-shaped band: for a width of 105 it runs from x 100 to 105 down the
        ' right side and 5 pixels high across the bottom, with slanted ends.
        Dim bandPoints() As Point = {New Point(m_width - 5, 5), New Point(m_width, 10), _
        New Point(m_width, m_height - 5), _
        New Point(m_width - 5, m_height), New Point(10, m_height), _
        New Point(5, m_height - 5), New Point(m_width - 5, m_height - 5)}
        myPath.AddLines(bandPoints)
        myRegion.Intersect(myPath)

        ' These half-circle arcs round the band's two ends and its outer corner.
        leftEndArc.AddArc(3, Me.Height - 7, 8, 7, 45, 180)
        myRegion.Union(leftEndArc)
        cornerArc.AddArc(m_width - 7, m_height - 7, 7, 7, 315, 180)
        myRegion.Union(cornerArc)
        topEndArc.AddArc(m_width - 7, 3, 7, 8, 225, 180)
        myRegion.Union(topEndArc)
        ' Only the band is painted and receives mouse input.
        Me.Region = myRegion
        myPath.Dispose()
        leftEndArc.Dispose()
        cornerArc.Dispose()
        topEndArc.Dispose()
        Me.Show()


    End Sub
End Class
