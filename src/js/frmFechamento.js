// Client script of the report launchers _report/frmFechamento.aspx and _report/frmEstatistica.aspx:
// the report chosen in SelListagem (values set by the code-behind) shows its filters, and
// BtnRelatorio / BtnExcel open its report page of this folder in the FraContent frame with the
// filters that page reads from its query string.

(function () {
    var Fecha_relatorios = {
        // value: [page, export page, filter blocks, query builder]
        FechaDia: ['frmFecha_content.aspx', '', ['divFilDtaFat', 'divFilCxaFat'], function () {
            return { DataFat: Fecha_valor('DataFat'), CodCxa: Fecha_valor('cboCaixa') };
        }],
        FechaDiaProf: ['frmFechaProf_content.aspx', '', ['divFilDtaFat', 'divFilCxaFat', 'divFilProfiss'], function () {
            return { DataFat: Fecha_valor('DataFat'), CodCxa: Fecha_valor('cboCaixa'), CodProf: Fecha_valor('cboProfiss') };
        }],
        FechaDetalhe: ['frmFechaDetalhe_content.aspx', '', ['divFilPeriodo'], Fecha_periodo],
        FechaDetalheProf: ['frmFechaDetProf_content.aspx', '', ['divFilPeriodo', 'divFilProfiss'], Fecha_periodoProf],
        FechaDetalheAjud: ['frmFechaDetAjud_content.aspx', '', ['divFilPeriodo', 'divFilProfiss'], Fecha_periodoProf],
        RelPendente: ['frmFechaPend_content.aspx', '', [], function () { return {}; }],
        // the salon's month closing exists only as the export page
        FechaMes: ['frmFechaMes_content_exc.aspx', 'frmFechaMes_content_exc.aspx', ['divFilMesAno'], Fecha_mesAno],
        FechaMesProf: ['frmFechaMesProf_content.aspx', 'frmFechaMesProf_content_exc.aspx', ['divFilMesAno'], Fecha_mesAno],
        // statistics: tipo 1-3 by day of the month MesAno, 101-103 by month of the year txtAno
        EstCli: ['frmEstatistica_content.aspx', 'frmEstatistica_content_exc.aspx', ['divFilMesAno', 'divFilProfiss'], function () { return Fecha_estat(1); }],
        EstSer: ['frmEstatistica_content.aspx', 'frmEstatistica_content_exc.aspx', ['divFilMesAno', 'divFilProfiss'], function () { return Fecha_estat(2); }],
        EstHor: ['frmEstatistica_content.aspx', 'frmEstatistica_content_exc.aspx', ['divFilMesAno', 'divFilProfiss'], function () { return Fecha_estat(3); }],
        EstCliMes: ['frmEstatistica_content.aspx', 'frmEstatistica_content_exc.aspx', ['divFilAno', 'divFilProfiss'], function () { return Fecha_estat(101); }],
        EstSerMes: ['frmEstatistica_content.aspx', 'frmEstatistica_content_exc.aspx', ['divFilAno', 'divFilProfiss'], function () { return Fecha_estat(102); }],
        EstHorMes: ['frmEstatistica_content.aspx', 'frmEstatistica_content_exc.aspx', ['divFilAno', 'divFilProfiss'], function () { return Fecha_estat(103); }]
    };

    var Fecha_filtros = ['divFilDtaFat', 'divFilMesAno', 'divFilAno', 'divFilCxaFat', 'divFilPeriodo', 'divFilProfiss', 'divFilFatura'];

    function Fecha_valor(id) {
        var c = document.getElementById(id);
        return c ? c.value : '';
    }

    function Fecha_periodo() {
        return { DataDe: Fecha_valor('txtDataDe'), DataAte: Fecha_valor('txtDataAte') };
    }

    function Fecha_periodoProf() {
        var p = Fecha_periodo();
        p.chkFlaFatura = 'false';
        p.cboProfiss = Fecha_valor('cboProfiss');
        return p;
    }

    function Fecha_mesAno() {
        return { MesAno: Fecha_valor('MesAno') };
    }

    function Fecha_estat(tipo) {
        return { tipo: tipo, MesAno: tipo > 100 ? Fecha_valor('txtAno') : Fecha_valor('MesAno'), cboProfiss: Fecha_valor('cboProfiss') };
    }

    function Fecha_escolhido() {
        return Fecha_relatorios[Fecha_valor('SelListagem')];
    }

    function SelListagem_onchange() {
        var r = Fecha_escolhido(), i, d;
        for (i = 0; i < Fecha_filtros.length; i++) {
            d = document.getElementById(Fecha_filtros[i]);
            if (d) { d.style.display = (r && r[2].indexOf(Fecha_filtros[i]) >= 0) ? '' : 'none'; }
        }
        d = document.getElementById('BtnExcel');
        if (d) { d.style.display = (r && r[1]) ? '' : 'none'; }
    }

    function Fecha_url(pagina, parametros) {
        var url = pagina, sep = '?', nome;
        for (nome in parametros) {
            if (Object.prototype.hasOwnProperty.call(parametros, nome)) {
                url += sep + nome + '=' + encodeURIComponent(parametros[nome]);
                sep = '&';
            }
        }
        return url;
    }

    function Fecha_abre(pagina, parametros) {
        var url = Fecha_url(pagina, parametros);
        var fra = document.getElementById('FraContent');
        if (fra) { fra.src = url; } else { window.location.href = url; }
        return false;
    }

    function BtnRelatorio_onclick() {
        var r = Fecha_escolhido();
        return r ? Fecha_abre(r[0], r[3]()) : false;
    }

    function BtnExcel_onclick() {
        var r = Fecha_escolhido();
        if (!r || !r[1]) { return false; }
        // the export pages are bare tables to save or copy into a spreadsheet: own window
        window.open(Fecha_url(r[1], r[3]()));
        return false;
    }

    window.addEventListener('load', function () {
        var s = document.getElementById('SelListagem'), b = document.getElementById('BtnRelatorio'), x = document.getElementById('BtnExcel');
        if (s) { s.onchange = SelListagem_onchange; }
        if (b) { b.onclick = BtnRelatorio_onclick; }
        if (x) { x.onclick = BtnExcel_onclick; }
        SelListagem_onchange();
    });
})();
