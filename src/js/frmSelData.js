// Client script of _report/frmSelData.aspx: the report buttons (the code-behind sets
// BtnRelatorio's onclick to one of these per ?Tipo=) open the matching report page of this
// folder in the FraContent frame, with the filters that page reads from its query string.
// Resize() is queued by the code-behind after every load.

function SelData_campo(id) {
    // Inside the master page the ids carry the content placeholder's prefix.
    return document.getElementById(id) || document.querySelector('[id$="_' + id + '"]');
}

function SelData_valor(id) {
    var c = SelData_campo(id);
    return c ? c.value : '';
}

function SelData_fatura() {
    var c = SelData_campo('chkFlaFatura');
    return (c && c.checked) ? 'true' : 'false';
}

function SelData_abre(pagina, parametros) {
    var url = pagina, sep = '?', nome;
    for (nome in parametros) {
        if (Object.prototype.hasOwnProperty.call(parametros, nome)) {
            url += sep + nome + '=' + encodeURIComponent(parametros[nome]);
            sep = '&';
        }
    }
    var fra = SelData_campo('FraContent');
    if (fra) {
        fra.src = url;
        Resize();
    } else {
        window.location.href = url;
    }
    return false;
}

function SelData_periodo() {
    return { DataDe: SelData_valor('txtDataDe'), DataAte: SelData_valor('txtDataAte') };
}

function SelData_periodoProf(comFatura) {
    var p = SelData_periodo();
    p.cboProfiss = SelData_valor('cboProfiss');
    if (comFatura) { p.chkFlaFatura = SelData_fatura(); }
    return p;
}

function BtnComissaoProf(obj) { return SelData_abre('frmComissaoProf_content.aspx', SelData_periodoProf(true)); }
function BtnComissaoAjud(obj) { return SelData_abre('frmComissaoAjud_content.aspx', SelData_periodoProf(true)); }
function BtnComissaoSub(obj) { return SelData_abre('frmComissaoSub_content.aspx', SelData_periodo()); }
function BtnComProdProf(obj) { return SelData_abre('frmComProdProf_content.aspx', SelData_periodoProf(false)); }
function BtnComProdVend(obj) { return SelData_abre('relComProdVend_content.aspx', SelData_periodoProf(false)); }
function BtnConsultaDetalhe(obj) { return SelData_abre('frmFechaDetalhe_content.aspx', SelData_periodo()); }
function BtnListaCheques(obj) { return SelData_abre('frmListaCheque_content.aspx', SelData_periodo()); }
function BtnListaCartao(obj) { return SelData_abre('frmListaCartao_content.aspx', SelData_periodo()); }
function BtnListaCaixinha(obj) { return SelData_abre('frmListaCaixinha_content.aspx', SelData_periodo()); }
function BtnCliPendente(obj) { return SelData_abre('frmListaCliPend_content.aspx', {}); }
function BtnConfElradex(obj) { return SelData_abre('frmConfElradex_content.aspx', { DataFat: SelData_valor('DataFat') }); }
// The occurrence report lists LogOperacao rows of one table: the comanda log (HIMVCORP) or the
// agenda log (AgeCliente), the two table names the code logs under.
function BtnOcoElradex(obj) {
    var p = SelData_periodo(); p.NomTab = 'HIMVCORP';
    return SelData_abre('frmOcoElradex-content.aspx', p);
}
function BtnOcoAgenda(obj) {
    var p = SelData_periodo(); p.NomTab = 'AgeCliente';
    return SelData_abre('frmOcoElradex-content.aspx', p);
}
function BtnListaServ(obj) { return SelData_abre('frmListaServ_content.aspx', {}); }
// frmListaProd_content: Tipo 0 = client price list, 1 = professional price list, 3 = stock.
function BtnListaProd(obj) { return SelData_abre('frmListaProd_content.aspx', { Tipo: '0' }); }
function BtnListaProd2(obj) { return SelData_abre('frmListaProd_content.aspx', { Tipo: '1' }); }
function BtnRelProEst(obj) { return SelData_abre('frmListaProd_content.aspx', { Tipo: '3' }); }

// Stretches the report frame down to the bottom of the window.
function Resize() {
    var fra = SelData_campo('FraContent');
    if (!fra) { return; }
    var alto = (window.innerHeight || document.documentElement.clientHeight) - fra.getBoundingClientRect().top - 8;
    if (alto < 100) { alto = 100; }
    fra.style.width = '100%';
    fra.style.height = alto + 'px';
}

if (window.addEventListener) {
    window.addEventListener('resize', Resize, false);
}
