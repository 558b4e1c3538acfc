''' <summary>One definition line of a screen item (the columns of Xml名称 in the definition file).</summary>
Public Structure udt項目Data
    Dim mstrName As String
    ''' <summary>
    ''' 0 hides the item's label and From box. On the 部門 line, 10 or 11 makes its box read-only for
    ''' the picker.
    ''' </summary>
    Dim mintFlag As Integer
    Dim mintKey As Integer
    ''' <summary>
    ''' Label position. The From box sits at +130, the To box at +270, and both boxes 3 px higher.
    ''' </summary>
    Dim mintPosX As Integer
    Dim mintPosY As Integer
    ''' <summary>
    ''' Sets tab order: From at mintIndex*2+1 and To right after it.
    ''' </summary>
    Dim mintIndex As Integer
    ''' <summary>
    ''' Only 1 lets Tab stop at the item's boxes.
    ''' </summary>
    Dim mintTabStop As Integer
    Dim mintHome As Integer
    Dim mintOrder As Integer
    Dim mintNoteFlag As Integer
    Dim mstrNoteContents As String
    ''' <summary>
    ''' Only 1 shows the "～" and the To box.
    ''' </summary>
    Dim mintToTxtFlag As Integer
    Dim mstrInitFrom As String
    Dim mstrInitTo As String
    ''' <summary>
    ''' The From and To boxes start with these numbers, and numeric boxes also take them as their
    ''' allowed minimum and maximum.
    ''' </summary>
    Dim mlngInitFrom As Long
    Dim mlngInitTo As Long
    ''' <summary>
    ''' Becomes the boxes' MaxLength.
    ''' </summary>
    Dim mintNnsMaxByte As Integer
    Dim mintCopyFlag As Integer
    ''' <summary>
    ''' The guide shown on the status line when a box is entered or refused.
    ''' </summary>
    Dim mstrMemo1 As String
    Dim mstrMemo2 As String
End Structure

''' <summary>
''' A check box or radio group: shown when mintFlag is 1, each box when its Flag is True, and
''' mblnchkNm…_Chk holding whether it is ticked.
''' </summary>
Public Structure udtボックス項目Data
    ''' <summary>
    ''' Only 1 builds the group's GroupBox.
    ''' </summary>
    Dim mintFlag As Integer
    Dim mstrGbxNm As String
    Dim mintLocationX As Integer
    Dim mintLocationY As Integer
    Dim mintSizeWidth As Integer
    Dim mintSizeHeight As Integer
    ''' <summary>
    ''' Each box n has Flag, which decides if it is made, then its X and Y inside the group, its
    ''' text, and _Chk. _Chk is the starting tick and is rewritten on every click in the group.
    ''' </summary>
    Dim mblnchkNm1Flag As Boolean
    Dim mintchkNm1_X As Integer
    Dim mintchkNm1_Y As Integer
    Dim mstrchkNm1 As String
    Dim mblnchkNm1_Chk As Boolean
    Dim mblnchkNm2Flag As Boolean
    Dim mintchkNm2_X As Integer
    Dim mintchkNm2_Y As Integer
    Dim mstrchkNm2 As String
    Dim mblnchkNm2_Chk As Boolean
    Dim mblnchkNm3Flag As Boolean
    Dim mintchkNm3_X As Integer
    Dim mintchkNm3_Y As Integer
    Dim mstrchkNm3 As String
    Dim mblnchkNm3_Chk As Boolean
    Dim mblnchkNm4Flag As Boolean
    Dim mintchkNm4_X As Integer
    Dim mintchkNm4_Y As Integer
    Dim mstrchkNm4 As String
    Dim mblnchkNm4_Chk As Boolean
    Dim mblnchkNm5Flag As Boolean
    Dim mintchkNm5_X As Integer
    Dim mintchkNm5_Y As Integer
    Dim mstrchkNm5 As String
    Dim mblnchkNm5_Chk As Boolean
    Dim mblnchkNm6Flag As Boolean
    Dim mintchkNm6_X As Integer
    Dim mintchkNm6_Y As Integer
    Dim mstrchkNm6 As String
    Dim mblnchkNm6_Chk As Boolean
    Dim mblnchkNm7Flag As Boolean
    Dim mintchkNm7_X As Integer
    Dim mintchkNm7_Y As Integer
    Dim mstrchkNm7 As String
    Dim mblnchkNm7_Chk As Boolean
    Dim mblnchkNm8Flag As Boolean
    Dim mintchkNm8_X As Integer
    Dim mintchkNm8_Y As Integer
    Dim mstrchkNm8 As String
    Dim mblnchkNm8_Chk As Boolean
End Structure

''' <summary>The column heads of a report.</summary>
Public Structure udt帳票ヘッダー項目Data
    Dim mstrHeaderNm1 As String
    Dim mstrHeaderNm2 As String
    Dim mstrHeaderNm3 As String
    Dim mstrHeaderNm4 As String
    Dim mstrHeaderNm5 As String
    Dim mstrHeaderNm6 As String
    Dim mstrHeaderNm7 As String
    Dim mstrHeaderNm8 As String
    Dim mstrHeaderNm9 As String
    Dim mstrHeaderNm10 As String
    Dim mstrHeaderNm11 As String
    Dim mstrHeaderNm12 As String
    Dim mstrHeaderNm13 As String
    Dim mstrHeaderNm14 As String
    Dim mstrHeaderNm15 As String
    Dim mstrHeaderNm16 As String
    Dim mstrHeaderNm17 As String
    Dim mstrHeaderNm18 As String
    Dim mstrHeaderNm19 As String
    Dim mstrHeaderNm20 As String
    Dim mstrHeaderNm21 As String
    Dim mstrHeaderNm22 As String
    Dim mstrHeaderNm23 As String
    Dim mstrHeaderNm24 As String
    Dim mstrHeaderNm25 As String
    Dim mstrHeaderNm26 As String
    Dim mstrHeaderNm27 As String
    Dim mstrHeaderNm28 As String
    Dim mstrHeaderNm29 As String
    Dim mstrHeaderNm30 As String
End Structure

''' <summary>One value of the command line.</summary>
Public Structure udtCommandData
    Dim mstrCommand As String
End Structure
