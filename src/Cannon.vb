''' <summary>
''' Shows a short pollen-burst animation. Shot arms it, and each later Draw call both advances and
''' renders it, drawing two Pollen objects scaled up around the cannon's location until the eighth
''' call switches it off. Locate must be set before drawing, since Draw translates to that point.
''' </summary>
Public Class Cannon
    Private myPollen As Pollen() = New Pollen(1) {}
#Region " サイド定数 "
    Private Enum Side As Byte
        Left = 0
        Right
        Length
    End Enum
#End Region '============================================================================================
#Region " 定数定義 "
    Public Const PowerLost As Byte = 2  '消費する花粉数
#End Region
#Region " 構成員 "
    Public Sub New()
        myPollen(Side.Left) = New Pollen
        myPollen(Side.Right) = New Pollen
    End Sub
    Public Sub Initialize()
        Me._Enabled = False
    End Sub
#End Region
#Region " 座標 "
    Private _Locate As Point                    '座標
    Public WriteOnly Property Locate() As Point
        Set(ByVal value As Point)
            Me._Locate = value
            ' These offsets are local to the cannon, because Draw translates to _Locate before
            ' drawing the pollen.
            myPollen(Side.Left).Locate = New Point(-10, 0)
            myPollen(Side.Right).Locate = New Point(10, 0)
        End Set
    End Property
#End Region '============================================================================================
#Region " 花粉砲制御 "
    Private _Enabled As Boolean                 '動作中フラグ
    Public ReadOnly Property Enabled() As Boolean
        Get
            Return Me._Enabled
        End Get
    End Property
    Private Counter As Byte                     '遅滞カウンタ
    Private Magnification As Integer            '倍率
    Public Sub Shot()
        Me._Enabled = True
        Me.Counter = 0
        Me.Magnification = 1
    End Sub
#End Region '============================================================================================
#Region " Draw "
    Public Sub Draw(ByVal Grp As Graphics)
        If Not Me._Enabled Then
            Return
        End If

        With Grp
            Me.Counter += 1
            ' The scale grows by the running count, giving 2, 4, 7, 11, 16, 22, 29 and 37 over the
            ' eight calls.
            Me.Magnification += Me.Counter

            '発射台
            .TranslateTransform(Me._Locate.X, Me._Locate.Y)
            .ScaleTransform(Me.Magnification, Me.Magnification)
            myPollen(Side.Left).Draw(Grp)
            myPollen(Side.Right).Draw(Grp)

            .ResetTransform()

            If Me.Counter = 8 Then
                Me._Enabled = False
            End If
        End With
    End Sub
#End Region
End Class
