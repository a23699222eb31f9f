''' <summary>
''' One row of a view filter. Logic is written as NONE, AND or OR when serialized.
''' </summary>
Public Class ViewFilterModel


    Public Enum LogicConstants
        Logic_None
        Logic_And
        Logic_Or
        None = Logic_None
        [And] = Logic_And
        [Or] = Logic_Or
    End Enum

    Public Property Variable As Integer

    Public Property OpenBracket As String

    Public Property ClosedBracket As String

    Public Property Logic As LogicConstants

    Public Property Condition As String

    Public Property Value As String

    ''' <summary>
    ''' Serialize data as double quoted string containing 6 comma separated values
    ''' </summary>
    Public Overrides Function toString() As String
        Dim substringPart = ""
        Dim formatString = """{0}"",""{1}"",""{2}"",""{3}"",""{4}"",""{5}"""
        Select Case Logic
            Case LogicConstants.Logic_None
                ' Field order is logic, open bracket, variable, condition, value, closed
                ' bracket.
                substringPart = String.Format(formatString, "NONE", OpenBracket, Variable, Condition, Value, ClosedBracket)

            Case LogicConstants.Logic_And
                substringPart = String.Format(formatString, "AND", OpenBracket, Variable, Condition, Value, ClosedBracket)

            Case LogicConstants.Logic_Or
                substringPart = String.Format(formatString, "OR", OpenBracket, Variable, Condition, Value, ClosedBracket)
        End Select

        ' Fields are double quoted by the format itself, so a ' inside Condition or Value is
        ' kept as is. For example, AND, "(", 12, ">", "5", ")" gives "AND","(","12",">","5",")". A
        ' Logic outside the enum gives "".
        Return substringPart
    End Function

End Class
