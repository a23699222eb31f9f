' Holds the fixed list of formula functions shown to users, each a method signature with a
' one-line description. The constructor hands the base ReadOnlyCollection a list built by the
' shared List property. Entries can therefore be read and enumerated but not added, removed or
' replaced. List builds a new list on each access, so every instance wraps a list of its own and
' shares nothing with another. The entries themselves can't change either, as FormulaEntry exposes
' only read-only properties.
Imports System.Collections.ObjectModel

''' <summary>
''' Used to present the user with the list of Formulas and Functions and their descriptions.
''' </summary>
Public Class FormulaEntryCollection
    Inherits ReadOnlyCollection(Of FormulaEntry)

    ''' <summary>
    ''' List is Shared, so it can be read in the MyBase.New call before the instance exists. There
    ''' are no parameters: every instance holds exactly the entries written below.
    ''' </summary>
    Sub New()
        MyBase.New(List)
    End Sub

    ''' <summary>
    ''' Forwards to ReadOnlyCollection.CopyTo unchanged, so the same rules apply. The array must not
    ''' be Nothing and the index must not be negative. The array must also have room for every entry
    ''' from that index on, otherwise an exception is thrown.
    ''' </summary>
    Public Shadows Sub CopyTo(array() As FormulaEntry, ByVal index As Integer)
        MyBase.CopyTo(array, index)
    End Sub

    ''' <summary>
    ''' Private, so only the constructor reads it; the getter returns a new List each time.
    ''' </summary>
    Private ReadOnly Shared Property List() As IList(Of FormulaEntry)
        Get
            ' In the signatures, V## is a variable number and V##..V## a range of variables. 1..99
            ' is how far back the functions described as "back 1..99" look, formula is any
            ' expression, and [] means no argument. For example, @MAVG[V##..V##,1..99] gives the
            ' moving average of a variable range over up to 99 earlier records. Callers see the
            ' entries in the order written here.
            Return New List(Of FormulaEntry) From {
              New FormulaEntry("@ABS[formula]", "Absolute value of formula"),
              New FormulaEntry("@ATAN[formula]", "Calc. ArcTan of formula (Radians)"),
              New FormulaEntry("@AVG[V##..V##]", "Return AVERAGE of variable range"),
              New FormulaEntry("@CASE[st,mn,mx,val,...]", "Return value if stmt within min/max range"),
              New FormulaEntry("@CHOOSE[V##,list]", "Return LIST item based on V## value (0..99)"),
              New FormulaEntry("@COMPLYCL%[V##..V##]", "Return % meeting compliance to Control Limits"),
              New FormulaEntry("@COMPLYSL%[V##..V##]", "Return % meeting compliance to Spec. Limits"),
              New FormulaEntry("@COS[formula]", "Calc. COS of formula (Radians)"),
              New FormulaEntry("@COUNT[V##..V##]", "COUNT non-null entries in variable range"),
              New FormulaEntry("@DAY[]", "Return DAY based on current record"),
              New FormulaEntry("@DOW[]", "Return DAY OF WEEK based on current record (1=Sun)"),
              New FormulaEntry("@EXP[formula]", "Calc. e to the power of formula"),
              New FormulaEntry("@FRACTION[V##]", "Converts Text variable V## into a numeric fraction"),
              New FormulaEntry("@HOUR[]", "Return HOUR based on current record"),
              New FormulaEntry("@IF[condition,T,F]", "Return result of T or F based on condition"),
              New FormulaEntry("@INT[formula]", "Return Integer value of formula"),
              New FormulaEntry("@ISNA[V##]", "Return 0(false) or 1(true) if V## is Null"),
              New FormulaEntry("@JULIAN[]", "Return Julian Date 1-366"),
              New FormulaEntry("@LCL[V##]", "Return LCL limit for variable V##"),
              New FormulaEntry("@LN[formula]", "Calc. LOG base e of formula"),
              New FormulaEntry("@LOG[formula]", "Calc. LOG base 10 of formula"),
              New FormulaEntry("@LSL[V##]", "Return LSL limit for variable V##"),
              New FormulaEntry("@MAVG[V##..V##,1..99]", "Calc. Moving Average of V##..V## back 1..99"),
              New FormulaEntry("@MAX[V##..V##]", "Return MAX value for variable range"),
              New FormulaEntry("@MC%OOL[V##..V##,1..99]", "Calc. Moving C%OOL of V##..V## back 1..99"),
              New FormulaEntry("@MCOUNT[V##..V##,1..99]", "Count non-null entries of V##..V## back 1..99"),
              New FormulaEntry("@MCPK[V##..V##,1..99]", "Calc. Moving Cpk of V##..V## back 1..99"),
              New FormulaEntry("@MCR[V##..V##,1..99]", "Calc. Moving CR of V##..V## back 1..99"),
              New FormulaEntry("@MINUTE[]", "Return MINUTE based on current record"),
              New FormulaEntry("@MIN[V##..V##]", "Return MIN value for variable range"),
              New FormulaEntry("@MMAX[V##..V##,1..99]", "Calc. MAX value of V##..V## back 1..99"),
              New FormulaEntry("@MMIN[V##..V##,1..99]", "Calc. MIN value of V##..V## back 1..99"),
              New FormulaEntry("@MO%OOL[V##..V##,1..99]", "Calc. Moving O%OOL of V##..V## back 1..99"),
              New FormulaEntry("@MOD[V#1,V#2]", "Calc. Integer remainder of division (V#1/V#2)"),
              New FormulaEntry("@MONTH[]", "Return MONTH based on current record"),
              New FormulaEntry("@MPREV[V##..V##,1..99]", "Return first non-null value of V##..V## back 1..99"),
              New FormulaEntry("@MRANGE[V##..V##,1..99]", "Calc. Moving RANGE of V##..V## back 1..99"),
              New FormulaEntry("@MSD[V##..V##,1..99]", "Calc. Moving Sdev of V##..V## back 1..99"),
              New FormulaEntry("@MSUM[V##..V##,1..99]", "Calc. SUM value of V##..V## back 1..99"),
              New FormulaEntry("@MTZ[V##..V##,1..99]", "Calc. Moving TZ of V##..V## back 1..99"),
              New FormulaEntry("@NA[]", "Return Null value"),
              New FormulaEntry("@OCTRL[V##..V##]", "Return # of variables Out of Ctrl. for Variable range"),
              New FormulaEntry("@OCTRL%[V##..V##]", "Return % of variables Out of Ctrl. for Variable range"),
              New FormulaEntry("@OSPEC[V##..V##]", "Return # of variables Out of Spec. for Variable range"),
              New FormulaEntry("@OSPEC%[V##..V##]", "Return % of variables Out OF Spec. for Variable range"),
              New FormulaEntry("@PI[]", "Return Pi (ie 3.1415926)"),
              New FormulaEntry("@POP[V##..V##]", "Special Population variable"),
              New FormulaEntry("@RANGE[V##..V##]", "Return RANGE value for Variable range"),
              New FormulaEntry("@RULE[V##..V##]", "Return # of Rule violations for variable range"),
              New FormulaEntry("@RULE%[V##..V##]", "Return % of Rule violations for variable range"),
              New FormulaEntry("@SD[V##..V##]", "Calc. Standard Deviation for Variable range"),
              New FormulaEntry("@SECOND[]", "Return SECOND (time) based on current record"),
              New FormulaEntry("@SGN[formula]", "Return -1,0,+1 if formula <,=,> than zero"),
              New FormulaEntry("@SIN[formula]", "Calc. SIN for formula (Radians)"),
              New FormulaEntry("@SQRT[formula]", "Calc. Square-Root of formula"),
              New FormulaEntry("@SUM[V##..V##]", "Calc. SUM of values for Variable range"),
              New FormulaEntry("@TAN[formula]", "Calc. TAN for formula (Radians)"),
              New FormulaEntry("@TARGET[V##]", "Return TARGET limit for variable V##"),
              New FormulaEntry("@TIMEDIFF[]", "Return Seconds since prev. Record in arrfunction(1).qwFunction =  file"),
              New FormulaEntry("@UCL[V##]", "Return UCL limit for variable V##"),
              New FormulaEntry("@USL[V##]", "Return USL limit for variable V##"),
              New FormulaEntry("@XBAR[V##..V##]", "Special XBAR-R variable"),
              New FormulaEntry("@YEAR[]", "Return YEAR (date) based on current record")
            }
        End Get
    End Property


End Class
