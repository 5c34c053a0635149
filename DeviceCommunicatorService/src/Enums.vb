''' <summary>
''' FeldProperty gives the position of each setting inside a field's '|'-separated property string,
''' read by GetFieldProperty and written by SetFieldProperty, and Counters selects which persisted
''' counter GetCounter increments.
''' </summary>
Public Enum FeldProperty
    Variable = 0
    Header = 1
    'Substring
    SubStringEnabled = 2
    SubStringStartPos = 3
    SubStringLen = 4
    'Format
    FormatEnabled = 5
    FormatFix = 6
    FormatLeftAlign = 7
    FormatString = 8
    'Gruppe/Summe
    Group = 9
    Summarise = 10
    'Filter
    Condition1 = 11
    Condition2 = 12
    Condition3 = 13
    Condition4 = 14
    Condition5 = 15

    'Enabled
    Enabled = 16
    Visible = 17

    Check = 18
    CheckRegEx = 19
    CheckOkMsg = 20
    CheckOkMsgTxt = 21
    CheckOkCol = 22
    CheckOkColName = 23
    CheckOkColValue = 24
    CheckNotOkMsg = 25
    CheckNotOkMsgTxt = 26
    CheckNotOkCol = 27
    CheckNotOkColName = 28
    CheckNotOkColValue = 29
End Enum
Public Enum Counters
    UserDaily = 0
    UserEternally = 1
    GlobalDaily = 2
    GlobalEternally = 3
End Enum
