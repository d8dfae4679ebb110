' Application-wide settings are kept as public fields of a module, so each one has a single copy
' shared by all code in the application. No code here assigns them, so each holds its type default
' (Nothing, 0 or False) until other code sets it.
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient

Imports System.Web.HttpContext

Module modSalao
    Public gsVersaoEXE As String
    Public gSalaoCorr As String

    Public gCtaCtbEstoque As Long
    ''' <summary>
    ''' In a comma list every name takes the type declared at the end.
    ''' </summary>
    Public gParShowValor, gnParDescValor As Integer
    Public gMaxDesCxa As Single
    Public gStandAlone As Integer
    Public gPathFoto As String 'variável do parâmetro DIRFOTO de cfgsalao
    Public gnParFechaPend As Integer
    Public gFechaCaixa As Boolean
    Public gVlrDolar As Decimal

    Public gParArred As String
    Public gNomeSalaoAbrev As String
    Public gnParEstServ As Integer
    Public gImprCart As Integer
    Public gParCodigoMaterialAuto, gParCodMatCodFam, gParDigVerCodMaterial As Integer
    Public gParCodigoFamilia As String
    Public gParCodigoMaterialFormato As String
    Public gParCodMatInt As Integer
    Public gParCodigoSubMatFormato, gParCodigoGruServico As String
    Public gCxaAjud As Integer


End Module
