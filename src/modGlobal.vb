Option Strict Off
Option Explicit On

Imports System.Globalization


Module modGlobal

#Region " Constants "

    'Define object types for assigning, displaying and unlocking
    Public Const LINETYPE_STRAIGHT As Integer = 0
    Public Const LINETYPE_CURVED As Integer = 1
    Public Const LINETYPE_CABLE As Integer = 2
    Public Const LINETYPE_TENDON As Integer = 3


#End Region

#Region "String"

    ' These are provided because the new strings routines are much slower
    ' than the old non-unicode ones.
    Friend Function StrCompX(ByVal nameA As String, ByVal nameB As String) As Boolean

        'Equivalent to StrComp(UCase(Trim(nameA)), UCase(Trim(nameB)), 1) = 0
        'Handy for string comparisons with the default string comparer

        'gave in to the null team
        If nameA = vbNullString Then
            nameA = ""
        End If
        If nameB = vbNullString Then
            nameB = ""
        End If
        ' Nothing and "" compare equal. Both sides are trimmed, then compared ignoring case under
        ' the invariant culture.
        Return (String.Compare(Trim(nameA), Trim(nameB), StringComparison.InvariantCultureIgnoreCase) = 0)

        'Using InvariantCultureIgnoreCase says exactly what we want to compare with 
        'and removes the necessity to call UCase at the same time which is just as likely not to being 
        'a good way to compare strings in a multi culture environment.
    End Function


    ''' <summary>
    ''' Returns the String.Compare sign: negative, zero or positive. It always ignores case under
    ''' the invariant culture, never trims, and treats Nothing as "".
    ''' </summary>
    Friend Function StrCompX(ByVal String1 As String, ByVal String2 As String, ByVal Compare As CompareMethod) As Integer

        'Provides an inline replacement for the VB6 StrComp function

        'gave in to the null team
        If String1 = vbNullString Then
            String1 = ""
        End If
        If String2 = vbNullString Then
            String2 = ""
        End If

        Return String.Compare(String1, String2, StringComparison.InvariantCultureIgnoreCase)

    End Function

    ''' <summary>
    ''' Returns "" for Nothing or "". Otherwise it upper-cases with the invariant culture, trimming
    ''' first unless trimString is False.
    ''' </summary>
    Friend Function UCASEX(ByVal name As String, Optional ByVal trimString As Boolean = True) As String

        If name = "" Then
            UCASEX = ""
        Else
            If name Is Nothing Then
                UCASEX = ""

            Else
                If trimString Then
                    UCASEX = Trim(name).ToUpper(CultureInfo.InvariantCulture)
                Else
                    UCASEX = name.ToUpper(CultureInfo.InvariantCulture)
                End If
            End If

        End If


    End Function


#End Region

End Module
