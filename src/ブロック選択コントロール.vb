' A horizontal strip of five read-only square boxes works as a 1 to 5 level selector: boxes from
' the left up to value are highlighted, and the rest take the panel's grey. Each box records
' whether the mouse is over it through its enter and leave events. A left-button release on the
' panel finds the hovered box, sets value to its 1-based position and repaints. Setting value
' raises ValueChanged every time, even when the value is unchanged, and does not repaint by
' itself, so code that sets it directly must call valueを表示 afterwards.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Public Class ブロック選択コントロール
    Inherits StackPanel
    Public Event ValueChanged(ByVal sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' Serves both as the upper clamp in the constructor and as the number of boxes built.
    ''' </summary>
    Const value最大値 As Integer = 5
    Const ブロックサイズ As Integer = 19
    Private _val As Integer = 0


    Public Property value() As Integer
        Get
            Return _val
        End Get
        Set(ByVal newValue As Integer)
            ' Only the constructor clamps the value; setting 7 here would highlight all five
            ' boxes.
            _val = newValue
            RaiseEvent ValueChanged(Me, New System.EventArgs())
        End Set
    End Property
    Public Sub Setvalue(ByVal v As Integer)
        value = v
    End Sub


    Public Sub New(ByVal _val As Integer, _tooltip As String)
        ' The parameter shadows the field, so these checks change only the argument: 0 becomes 1
        ' and 9 becomes 5.
        If _val < 1 Then
            _val = 1
        End If
        If _val > value最大値 Then
            _val = value最大値
        End If
        value = _val

        Me.ToolTip = _tooltip
        Me.FlowDirection = FlowDirection.LeftToRight
        Me.Orientation = Orientation.Horizontal
        Me.Background = Brushes.DimGray
        Me.Height = 25
        Me.Width = 118

        With New BrushConverter
            Dim i As Integer = 0
            Do
                ' The panel's DimGray is passed as the unselected colour, so unselected boxes
                ' blend in; the loop runs for i = 0 to 4, making five boxes.
                Dim a As New block_user1(False, .ConvertFrom("#FF9DE9E9"), Me.Background, ブロックサイズ)
                Me.Children.Add(a)
                i = i + 1
            Loop While i <= value最大値 - 1
        End With
        valueを表示()

        ' The Preview (tunnelling) event reaches the panel before the child text boxes can handle
        ' the release.
        AddHandler PreviewMouseLeftButtonUp, AddressOf border_MouseLeftButtonUp

    End Sub

    Public Sub valueを表示()
        Dim i As Integer = 1
        ' Assumes every child is a block_user1; i is the 1-based position, so with value 3 boxes 1
        ' to 3 are highlighted and boxes 4 and 5 are grey.
        For Each x As block_user1 In Children
            If i <= Me.value Then
                x.IsSelected = True
            Else
                x.IsSelected = False
            End If
            x.背景色変更()
            i = i + 1
        Next

    End Sub

    Private Sub border_MouseLeftButtonUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim i As Integer = 1
        ' If the release lands where no box is hovered, such as on a margin, the loop ends without
        ' changing value or raising the event.
        For Each x In Children
            If TypeOf x Is block_user1 Then
                If DirectCast(x, block_user1).IsMouseOn Then
                    Me.Setvalue(i)
                    valueを表示()
                    Return
                End If
            End If
            i = i + 1
        Next
    End Sub



    ''' <summary>
    ''' Read-only text box used as one square; IsSelected chooses between its two brushes and
    ''' IsMouseOn follows the pointer.
    ''' </summary>
    Public Class block_user1
        Inherits TextBox
        Public Property ハイライト色 As Brush
        Public Property 背景色 As Brush
        Public Property IsMouseOn As Boolean = False
        Public Property IsSelected As Boolean = False


        Public Sub New(ByVal 表示制御 As Boolean, _ハイライト色 As Brush, _背景色 As Brush,
                       size As Integer)
            ハイライト色 = _ハイライト色
            Me.背景色 = _背景色
            IsSelected = 表示制御
            Me.Width = size
            Me.Height = size
            Me.BorderBrush = Brushes.DarkGray
            Me.BorderThickness = New Thickness(1, 1, 1, 1)
            Me.Margin = New Thickness(3, 2, 1, 2)
            Me.IsReadOnly = True
            背景色変更()
            AddHandler MouseEnter, AddressOf border_MouseEnter
            AddHandler MouseLeave, AddressOf border_MouseLeave
        End Sub


        ''' <summary>
        ''' Changing IsSelected alone does not repaint, so this must be called after it changes.
        ''' </summary>
        Public Sub 背景色変更()
            If Me.IsSelected Then
                Me.Background = Me.ハイライト色
            Else
                Me.Background = Me.背景色
            End If
        End Sub

        Private Sub border_MouseEnter(ByVal sender As Object, ByVal e As MouseEventArgs)
            ' The thick border is hover feedback; MouseLeave restores the 1-pixel border and
            ' clears the flag.
            Me.BorderThickness = New Thickness(3, 3, 3, 3)
            Me.Cursor = Cursors.Arrow
            IsMouseOn = True
        End Sub

        Private Sub border_MouseLeave(ByVal sender As Object, ByVal e As MouseEventArgs)
            Me.BorderThickness = New Thickness(1, 1, 1, 1)
            IsMouseOn = False
        End Sub
    End Class


End Class
