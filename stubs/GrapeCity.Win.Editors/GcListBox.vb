' Stand-in for the GcListBox control of GrapeCity's InputMan, which no registry here serves.
' A ListView that shows one path a row, with only the members that FormMain and its designer use.

Public Class GcListBox
    Inherits ListView
    Implements ISupportInitialize

    Private ReadOnly templates As New List(Of ItemTemplate)
    Private ReadOnly headerPane As ListHeaderPane
    Private scrollBarsValue As ScrollBars = ScrollBars.Both

    Public Sub New()
        View = View.Details
        FullRowSelect = True
        Columns.Add(String.Empty)
        headerPane = New ListHeaderPane(Me)
    End Sub

    Public ReadOnly Property ItemTemplates As List(Of ItemTemplate)
        Get
            Return templates
        End Get
    End Property

    Public ReadOnly Property ListHeaderPane As ListHeaderPane
        Get
            Return headerPane
        End Get
    End Property

    Public Property ScrollBars As ScrollBars
        Get
            Return scrollBarsValue
        End Get
        Set(value As ScrollBars)
            scrollBarsValue = value
            Scrollable = value <> ScrollBars.None
        End Set
    End Property

    ' The one column spans the list, so a row shows the whole path.
    Protected Overrides Sub OnResize(e As EventArgs)
        MyBase.OnResize(e)
        Columns(0).Width = ClientSize.Width
    End Sub

    Public Sub BeginInit() Implements ISupportInitialize.BeginInit
    End Sub

    Public Sub EndInit() Implements ISupportInitialize.EndInit
    End Sub

End Class

Public Class ItemTemplate

    Public Property BackColor As Color

End Class

Public Class ListHeaderPane

    Private ReadOnly owner As ListView

    Friend Sub New(owner As ListView)
        Me.owner = owner
    End Sub

    Public Property Height As Integer

    Public Property Visible As Boolean
        Get
            Return owner.HeaderStyle <> ColumnHeaderStyle.None
        End Get
        Set(value As Boolean)
            owner.HeaderStyle = If(value, ColumnHeaderStyle.Nonclickable, ColumnHeaderStyle.None)
        End Set
    End Property

End Class
