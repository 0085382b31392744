''' <summary>
''' Declares three enumerations whose members take default Integer values counting up from zero.
''' </summary>
Public Enum 線2DType1
    ベジエ
    直線
    四角形グループ化
End Enum
Public Enum 線2DType2
    通常
    補助線

End Enum
Public Enum ハンドルポイント属性
    通常
    非表示
    円形ハンドルポイント
    中点
    座標ハンドル
    カーソル
    ObjHP
End Enum
