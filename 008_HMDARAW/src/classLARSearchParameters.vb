''' <summary>
''' Collects respondent filters (ID, institution name, agency code) and location filters (state, MSA
''' and county codes), and turns them into SQL WHERE text or a tab-separated summary. Each bln
''' property reports whether its filter is set: text counts when it is not empty, and a code counts
''' when it is greater than zero. BuildWhereClause checks those flags in a fixed order, takes each
''' matching fragment from its Get...Criteria function and joins the fragments with AND.
''' HasMainCriteria tests the same five flags. The institution name is carried and summarised but
''' never filtered on.
''' </summary>
Public Class classLARSearchParameters

#Region "Constructor"

    'Constructor
    Public Sub New()
        'Set necessary objects
        Me.strRID = ""
        Me.strInstName = ""
        Me.strAgencyCode = ""
    End Sub

#End Region

#Region "Respondent Properties"

    Private _strRID As String

    Public Property strRID As String
        Get
            Return _strRID
        End Get
        Set(value As String)
            _strRID = value
        End Set
    End Property
    Public ReadOnly Property blnRID As Boolean
        Get
            ' Any non-empty value counts as set, including one made only of spaces.
            Return strRID <> ""
        End Get
    End Property

    ''' <summary>
    ''' Only GetMainCriteriaString reads this value; neither the WHERE clause nor HasMainCriteria
    ''' uses it.
    ''' </summary>
    Public Property strInstName As String
    Public ReadOnly Property blnInstName As Boolean
        Get
            Return strInstName <> ""
        End Get
    End Property

    Private _strAgencyCode As String

    Public Property strAgencyCode As String
        Get
            Return _strAgencyCode
        End Get
        Set(value As String)
            _strAgencyCode = value
        End Set
    End Property

    Public ReadOnly Property blnAgencyCode As Boolean
        Get
            Return strAgencyCode <> ""
        End Get
    End Property

#End Region

#Region "Location Properties"

    Private _intState As Integer

    Public Property intState As Integer
        Get
            Return _intState
        End Get
        Set(value As Integer)
            _intState = value
        End Set
    End Property

    Public ReadOnly Property blnState As Boolean
        Get
            ' Zero or any negative code means there is no state filter, so 0 is the unset value.
            Return intState > 0
        End Get
    End Property

    Private _intMSA As Integer

    Public Property intMSA As Integer
        Get
            Return _intMSA
        End Get
        Set(value As Integer)
            _intMSA = value
        End Set
    End Property

    Public ReadOnly Property blnMSA As Boolean
        Get
            Return intMSA > 0
        End Get
    End Property

    Private _intCounty As Integer

    Public Property intCounty As Integer
        Get
            Return _intCounty
        End Get
        Set(value As Integer)
            _intCounty = value
        End Set
    End Property

    Public ReadOnly Property blnCounty As Boolean
        Get
            Return intCounty > 0
        End Get
    End Property

    Public ReadOnly Property blnLocation As Boolean
        Get
            If blnState = True Or blnMSA = True Or blnCounty = True Then Return True Else Return False
        End Get
    End Property

#End Region

#Region "Build Where Emport Clause"

    ''' <summary>
    ''' Method will build the entire where clause based on parameters
    ''' </summary>
    ''' <param name="strTableName"></param>
    ''' <returns></returns> 
    Public Function BuildWhereClause(Optional strTableName As String = "") As String
        'Var
        Dim strReturn As String = ""

        'Add Respondent 
        If Me.blnRID Then
            ' Each criterion begins with its column name, so a table name such as lar gives
            ' lar.respid = '...'; with no table name the bare column is used.
            If strTableName = "" Then
                strReturn &= GetRIDCiteria() & " AND "
            Else
                strReturn &= strTableName & "." & GetRIDCiteria() & " AND "
            End If
        End If

        'Add Agency Code
        If Me.blnAgencyCode Then
            If strTableName = "" Then
                strReturn &= GetAgencyCodeCriteria() & " AND "
            Else
                strReturn &= strTableName & "." & GetAgencyCodeCriteria() & " AND "
            End If
        End If

        'add state
        If Me.blnState Then
            If strTableName = "" Then
                strReturn &= GetStateCriteria() & " AND "
            Else
                strReturn &= strTableName & "." & GetStateCriteria() & " AND "
            End If
        End If
        'add msa
        If Me.blnMSA Then
            If strTableName = "" Then
                strReturn &= GetMSACriteria() & " AND "
            Else
                strReturn &= strTableName & "." & GetMSACriteria() & " AND "
            End If
        End If
        'add county
        If Me.blnCounty Then
            If strTableName = "" Then
                strReturn &= GetCountyCriteria() & " AND "
            Else
                strReturn &= strTableName & "." & GetCountyCriteria() & " AND "
            End If
        End If

        'Trim the last AND
        If strReturn <> "" Then strReturn = strReturn.Substring(0, strReturn.Length - 4)
        ' The trim above drops the last four characters, "AND ", and leaves one trailing space, so
        ' a RID of X alone gives "respid = 'X' ". With no filters set the result is an empty
        ' string.
        Return strReturn
    End Function


#End Region

#Region "Has Main Criteria"

    ''' <summary>
    ''' Returns whether a Main Search Criteria has been selected
    ''' </summary>
    ''' <returns></returns>
    Public Function HasMainCriteria() As Boolean
        ' Uses the same five flags as BuildWhereClause, so this is True exactly when that function
        ' returns non-empty text; an institution name alone is not enough.
        If blnRID = True _
        Or blnAgencyCode = True _
        Or blnState = True _
        Or blnMSA = True _
        Or blnCounty = True _
        Then Return True Else Return False
    End Function

#End Region

#Region "Get Criteria String"

    ''' <summary>
    ''' Returns string criteria for Respondent search for Respondent ID
    ''' </summary>
    ''' <returns></returns>
    Public Function GetRIDCiteria() As String
        ' Single quotes are doubled so the value stays inside the SQL literal: AB'C becomes respid
        ' = 'AB''C'.
        Return "respid = '" & Replace(_strRID, "'", "''") & "'"
    End Function
    ''' <summary>
    ''' Returns string criteria for Respondent search for Agency Code
    ''' </summary>
    ''' <returns></returns>
    Public Function GetAgencyCodeCriteria() As String
        Return "agycd = '" & Replace(_strAgencyCode, "'", "''") & "'"
    End Function
    ''' <summary>
    ''' Returns string criteria for Location search for State
    ''' </summary>
    ''' <returns></returns>
    Public Function GetStateCriteria() As String
        ' Codes are written unquoted as numeric literals, so 6 gives state_code = 6. These
        ' functions do not check the flag, so a code of 0 would give state_code = 0.
        Return "state_code = " & _intState.ToString
    End Function
    ''' <summary>
    ''' Returns string criteria for Location search for MSA
    ''' </summary>
    ''' <returns></returns>
    Public Function GetMSACriteria() As String
        Return "msa_code = " & _intMSA.ToString
    End Function
    ''' <summary>
    ''' Returns string criteria for Location search for County
    ''' </summary>
    ''' <returns></returns>
    Public Function GetCountyCriteria() As String
        Return "county_code = " & _intCounty.ToString
    End Function

#End Region

#Region "Get Main Criteria String"

    ''' <summary>
    ''' Method will build and return a string that represents all criteria
    ''' Criteria includes Respondent and Location
    ''' </summary>
    ''' <returns></returns>
    Public Function GetMainCriteriaString() As String
        Dim strReturn As String

        ' Six fields in fixed order (RID, agency code, institution name, state, MSA, county),
        ' separated by five tabs.
        strReturn = _strRID & vbTab & _strAgencyCode & vbTab & _strInstName & vbTab

        ' A zero code becomes an empty field, but unlike the bln flags a negative code is written
        ' out. For example, state 0, MSA 123 and county 0 give RID, tab, agency, tab, name, tab,
        ' tab, 123, tab.
        If _intState = 0 Then
            strReturn &= vbTab
        Else
            strReturn &= _intState.ToString & vbTab
        End If

        If _intMSA = 0 Then
            strReturn &= vbTab
        Else
            strReturn &= _intMSA.ToString & vbTab
        End If

        ' County is the last field, so no tab follows it.
        If _intCounty <> 0 Then strReturn &= _intCounty.ToString

        Return strReturn
    End Function

#End Region

End Class
