Imports Fensavex.Db
Imports Fensavex.Db.SQLite


''' <summary>
''' Const定数クラス
''' </summary>
''' <remarks></remarks>
Public Class SystemConst
    ''' <summary>
    ''' Only Shared members are used; instances carry no state.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' データベースパスワード取得
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property DataBasePassword() As String
        Get
            ' Pieces are joined in array order, WORD1 to WORD64, so moving, adding or removing an
            ' entry changes the resulting password.
            Dim const_str As String() = {
                WORD1, WORD2, WORD3, WORD4, WORD5, WORD6, WORD7, WORD8,
                WORD9, WORD10, WORD11, WORD12, WORD13, WORD14, WORD15, WORD16,
                WORD17, WORD18, WORD19, WORD20, WORD21, WORD22, WORD23, WORD24,
                WORD25, WORD26, WORD27, WORD28, WORD29, WORD30, WORD31, WORD32,
                WORD33, WORD34, WORD35, WORD36, WORD37, WORD38, WORD39, WORD40,
                WORD41, WORD42, WORD43, WORD44, WORD45, WORD46, WORD47, WORD48,
                WORD49, WORD50, WORD51, WORD52, WORD53, WORD54, WORD55, WORD56,
                WORD57, WORD58, WORD59, WORD60, WORD61, WORD62, WORD63, WORD64
            }
            ' String.Concat joins with no separator and treats a Nothing element as an empty
            ' string.
            Return String.Concat(const_str)
        End Get

    End Property

    ''' <summary>
    ''' Shared ReadOnly fields are set before the class is first used; the property reads them on
    ''' every call and builds a new string each time.
    ''' </summary>
    Private Shared ReadOnly WORD1 As String = "<PWD_01>"
    ''' <summary>
    ''' WORD2 is joined straight after WORD1 with no separator, so the result's length is the sum of
    ''' the piece lengths: pieces of 3 and 5 characters give an 8-character start.
    ''' </summary>
    Private Shared ReadOnly WORD2 As String = "<PWD_02>"
    Private Shared ReadOnly WORD3 As String = "<PWD_03>"
    Private Shared ReadOnly WORD4 As String = "<PWD_04>"
    Private Shared ReadOnly WORD5 As String = "<PWD_05>"
    Private Shared ReadOnly WORD6 As String = "<PWD_06>"
    Private Shared ReadOnly WORD7 As String = "<PWD_07>"
    Private Shared ReadOnly WORD8 As String = "<PWD_08>"
    Private Shared ReadOnly WORD9 As String = "<PWD_09>"
    ''' <summary>
    ''' The order of entries in the DataBasePassword array sets the output, not the order of these
    ''' declarations, so moving WORD10's declaration elsewhere in the class leaves the result
    ''' unchanged.
    ''' </summary>
    Private Shared ReadOnly WORD10 As String = "<PWD_10>"
    Private Shared ReadOnly WORD11 As String = "<PWD_11>"
    Private Shared ReadOnly WORD12 As String = "<PWD_12>"
    Private Shared ReadOnly WORD13 As String = "<PWD_13>"
    Private Shared ReadOnly WORD14 As String = "<PWD_14>"
    Private Shared ReadOnly WORD15 As String = "<PWD_15>"
    Private Shared ReadOnly WORD16 As String = "<PWD_16>"
    Private Shared ReadOnly WORD17 As String = "<PWD_17>"
    ''' <summary>
    ''' Shared field initializers run in declaration order when the type is initialized, but no
    ''' initializer here reads another field, so reordering these lines cannot change any value.
    ''' </summary>
    Private Shared ReadOnly WORD18 As String = "<PWD_18>"
    Private Shared ReadOnly WORD19 As String = "<PWD_19>"
    Private Shared ReadOnly WORD20 As String = "<PWD_20>"
    Private Shared ReadOnly WORD21 As String = "<PWD_21>"
    Private Shared ReadOnly WORD22 As String = "<PWD_22>"
    Private Shared ReadOnly WORD23 As String = "<PWD_23>"
    Private Shared ReadOnly WORD24 As String = "<PWD_24>"
    ''' <summary>
    ''' Because these fields are ReadOnly, they can only be assigned in their initializer or a
    ''' Shared constructor of this class, so other code cannot change a piece at run time.
    ''' </summary>
    Private Shared ReadOnly WORD25 As String = "<PWD_25>"
    Private Shared ReadOnly WORD26 As String = "<PWD_26>"
    Private Shared ReadOnly WORD27 As String = "<PWD_27>"
    Private Shared ReadOnly WORD28 As String = "<PWD_28>"
    Private Shared ReadOnly WORD29 As String = "<PWD_29>"
    Private Shared ReadOnly WORD30 As String = "<PWD_30>"
    Private Shared ReadOnly WORD31 As String = "<PWD_31>"
    Private Shared ReadOnly WORD32 As String = "<PWD_32>"
    ''' <summary>
    ''' Renaming any piece, such as WORD33, also needs the same change in the DataBasePassword
    ''' array, or the class no longer compiles.
    ''' </summary>
    Private Shared ReadOnly WORD33 As String = "<PWD_33>"
    Private Shared ReadOnly WORD34 As String = "<PWD_34>"
    Private Shared ReadOnly WORD35 As String = "<PWD_35>"
    Private Shared ReadOnly WORD36 As String = "<PWD_36>"
    Private Shared ReadOnly WORD37 As String = "<PWD_37>"
    Private Shared ReadOnly WORD38 As String = "<PWD_38>"
    Private Shared ReadOnly WORD39 As String = "<PWD_39>"
    Private Shared ReadOnly WORD40 As String = "<PWD_40>"
    ''' <summary>
    ''' A piece set to an empty string adds nothing, so its neighbours join directly and the result
    ''' is shorter by that piece's former length.
    ''' </summary>
    Private Shared ReadOnly WORD41 As String = "<PWD_41>"
    Private Shared ReadOnly WORD42 As String = "<PWD_42>"
    Private Shared ReadOnly WORD43 As String = "<PWD_43>"
    Private Shared ReadOnly WORD44 As String = "<PWD_44>"
    Private Shared ReadOnly WORD45 As String = "<PWD_45>"
    Private Shared ReadOnly WORD46 As String = "<PWD_46>"
    Private Shared ReadOnly WORD47 As String = "<PWD_47>"
    Private Shared ReadOnly WORD48 As String = "<PWD_48>"
    ''' <summary>
    ''' Changing one piece, such as WORD49, changes the whole string that DataBasePassword returns,
    ''' even though the other 63 pieces stay the same.
    ''' </summary>
    Private Shared ReadOnly WORD49 As String = "<PWD_49>"
    Private Shared ReadOnly WORD50 As String = "<PWD_50>"
    Private Shared ReadOnly WORD51 As String = "<PWD_51>"
    Private Shared ReadOnly WORD52 As String = "<PWD_52>"
    Private Shared ReadOnly WORD53 As String = "<PWD_53>"
    Private Shared ReadOnly WORD54 As String = "<PWD_54>"
    Private Shared ReadOnly WORD55 As String = "<PWD_55>"
    Private Shared ReadOnly WORD56 As String = "<PWD_56>"
    ''' <summary>
    ''' Being Private, these fields are read within this class only by DataBasePassword, so their
    ''' split into pieces is not visible outside it.
    ''' </summary>
    Private Shared ReadOnly WORD57 As String = "<PWD_57>"
    Private Shared ReadOnly WORD58 As String = "<PWD_58>"
    Private Shared ReadOnly WORD59 As String = "<PWD_59>"
    Private Shared ReadOnly WORD60 As String = "<PWD_60>"
    Private Shared ReadOnly WORD61 As String = "<PWD_61>"
    Private Shared ReadOnly WORD62 As String = "<PWD_62>"
    Private Shared ReadOnly WORD63 As String = "<PWD_63>"
    ''' <summary>
    ''' WORD64 ends the returned string. A new WORD65 would need both a declaration and an array
    ''' entry after WORD64, or the property would never read it.
    ''' </summary>
    Private Shared ReadOnly WORD64 As String = "<PWD_64>"

End Class
