' Stand-in for ESWCom10.DataGridStyle: saving a user's grid style and going back to the defaults.
' TFbold and TFstrikeout are the write names of TitBold and TitStrikeout.
Imports ESCommon

Partial Public Class DataGridStyle
    Public WriteOnly Property TFbold() As Integer
        Set(ByVal value As Integer)
            TitBold = value
        End Set
    End Property

    Public WriteOnly Property TFstrikeout() As Integer
        Set(ByVal value As Integer)
            TitStrikeout = value
        End Set
    End Property

    ''' <summary>Stores every property set on this object for the signed-in user.</summary>
    Public Function Save() As Boolean
        For Each kv As KeyValuePair(Of String, String) In mProps
            Store.Exec("insert or replace into gridStyles (userId, prop, val) values (@p0, @p1, @p2)", mState.userId, kv.Key, kv.Value)
        Next
        Return True
    End Function

    ''' <summary>Forgets the user's saved style, so the defaults apply again.</summary>
    Public Function ToResume() As Boolean
        Store.Exec("delete from gridStyles where userId = @p0", mState.userId)
        mProps.Clear()
        Return True
    End Function
End Class
