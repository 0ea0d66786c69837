''' <summary>
''' One trait entry with plain public fields that nothing validates.
''' </summary>
Friend Class FeatureData
    '特徴名
    Public Name As String
    '取得レベル
    Public Level As Double
    '特徴効果
    Public StrData As String
    '条件・必要技能
    Public NecessarySkill As String
    '条件・必要特徴
    Public NecessaryCondition As String
End Class
