' Holds shared enumerations and a serializable record of grid style settings for the web pages.
' The enumerations carry no behaviour; code that takes their values decides what each number
' means.
Imports Microsoft.VisualBasic
Imports System.Web.UI

Namespace ESWeb10.inc
''' <summary>
''' Several groups of names reuse the same numbers, so 3 may stand for esByNo, esByPattern,
''' esByLogin or esACCreate. Only the receiving call tells which is meant.
''' </summary>
Public Enum esKeyNameForGet
    esById = 1
    esByName = 2
    esByNo = 3
    esByRt = 4

    esByPattern = 3
    esByLogin = 3
    esByRepName = 5
    esACWrite = 1
    esACRead = 2
    esACCreate = 3
    esACDesign = 4
    esACTabRead = 5
    esACTabWrite = 6
    esACTabMap = 7
    esGiveTo = 1
    esGetFrom = 2
End Enum

Public Enum esOuterLinkPara
    loginName = 1
End Enum

''' <summary>
''' Holds two parallel sets of font, colour and text-decoration settings, one prefixed th and one H,
''' followed by further colour strings, turnflag and pageSize. Serializable allows it to be stored
''' through binary serialization.
''' </summary>
<System.Serializable()> Public Structure styleInfo
    Dim Server_style As String
    Dim DBName_style As String
    Dim thBgColor As String
    Dim thbgFontColor As String
    Dim thbgFontName As String
    Dim thbgFontSize As Integer
    Dim theight As Integer
    Dim setBold As Integer
    Dim setItalic As Integer
    Dim setOverline As Integer
    Dim setUnderline As Integer
    Dim setStrikeout As Integer
    Dim setClrj As Integer
    Dim HbgColor As String
    Dim HbgFontColor As String
    Dim HbgFontName As String
    Dim HbgFontSize As Integer
    Dim Htheight As Integer
    Dim setHBold As Integer
    Dim setHItalic As Integer
    Dim setHOverline As Integer
    Dim setHUnderline As Integer
    Dim setHStrikeout As Integer
    Dim setHClrj As Integer
    Dim setHWeight As Integer
    Dim thselBgColor As String
    Dim thoverColor As String
    Dim thoutColor As String
    Dim turnColor1 As String
    Dim turnColor2 As String
    Dim turnflag As Integer
    Dim pageSize As Integer
End Structure
End Namespace
