// Client side of the MagCombo server control (MagCombo20.AspNet.VB.Controls.MagCombo) and its
// drop-down panel (MagCombo20_Panel...MagCombo_panel, one per page).
//
// The control renders, for a combo whose client id is X:
//   X_txtTexto (the text box), X_btnlista / X_btnfecha (open / close images) and the hidden
//   fields X_txtCodigo, X_txtTexto1..5, X_txtCondicao, X_SQLAlt, X_txtOnChange,
//   X_txtFlagDisableSearch, X_ComboWidth.
// Its onfocus / list button call InitMagCombo(X, QtdReg, Connection, SQL, CampoTexto,
// CampoCodigo, NoMatch, WidthCombo, Format, Header, then CampoTexto, Width, Format, Header, Align
// for columns 1..5); Connection, SQL and the CampoTexto/CampoCodigo values come encrypted and are
// handed to ../_config/magcomboService.aspx?tipo=MAGCOMBO unchanged, which answers
//   <xmldata><erro>0</erro><itens><item><codigo/><texto/><texto1/>..</item>..</itens></xmldata>
// (erro 1 with msgerr on a database error, erro 2 with href when the session has expired).

var MagCombo_url = '../_config/magcomboService.aspx';
var MagCombo_atual = null;      // settings of the combo that has the focus
var MagCombo_itens = [];        // items shown in the panel
var MagCombo_sel = -1;          // highlighted row
var MagCombo_timer = null;
var MagCombo_pedido = 0;        // number of the last request, older answers are dropped

function MagCombo_el(id) {
    return document.getElementById(id);
}

function MagCombo_painel(nome) {
    // The panel's parts keep their fixed ids, maybe behind a naming-container prefix.
    return document.getElementById(nome) || document.querySelector('[id$="_' + nome + '"]');
}

function InitMagCombo(id, qtdReg, connection, sql, campoTexto, campoCodigo, noMatch, widthCombo, format, header,
                      t1, w1, f1, h1, a1, t2, w2, f2, h2, a2, t3, w3, f3, h3, a3,
                      t4, w4, f4, h4, a4, t5, w5, f5, h5, a5) {
    if (MagCombo_atual && MagCombo_atual.id !== id) {
        MagCombo_fecha();
    }
    MagCombo_atual = {
        id: id,
        qtdReg: qtdReg || 0,
        connection: connection || '',
        sql: sql || '',
        campoTexto: campoTexto || '',
        campoCodigo: campoCodigo || '',
        noMatch: (noMatch !== false),
        widthCombo: widthCombo || 0,
        format: format || '',
        header: header || '',
        colunas: [
            { campo: t1 || '', width: w1 || 0, format: f1 || '', header: h1 || '', align: a1 || 0 },
            { campo: t2 || '', width: w2 || 0, format: f2 || '', header: h2 || '', align: a2 || 0 },
            { campo: t3 || '', width: w3 || 0, format: f3 || '', header: h3 || '', align: a3 || 0 },
            { campo: t4 || '', width: w4 || 0, format: f4 || '', header: h4 || '', align: a4 || 0 },
            { campo: t5 || '', width: w5 || 0, format: f5 || '', header: h5 || '', align: a5 || 0 }
        ],
        textoInicial: MagCombo_valor(id, 'txtTexto')
    };
}

function MagCombo_campo(id, parte) {
    return MagCombo_el(id + '_' + parte);
}

function MagCombo_valor(id, parte) {
    var c = MagCombo_campo(id, parte);
    return c ? c.value : '';
}

function MagCombo_poe(id, parte, valor) {
    var c = MagCombo_campo(id, parte);
    if (c) { c.value = valor; }
}

function MagCombo_pesquisaDesligada() {
    return !MagCombo_atual || MagCombo_valor(MagCombo_atual.id, 'txtFlagDisableSearch') === '1' ||
        MagCombo_atual.connection === '';
}

// Opens the list (list button), starting at the text typed so far.
function ShowMagCombo() {
    if (MagCombo_pesquisaDesligada()) { return; }
    var txt = MagCombo_campo(MagCombo_atual.id, 'txtTexto');
    if (txt) { try { txt.focus(); } catch (e) { } }
    MagCombo_busca(txt ? txt.value : '', '');
}

function MagCombo_busca(texto, key) {
    var c = MagCombo_atual;
    if (!c) { return; }
    var p = {
        tipo: 'MAGCOMBO',
        QtdReg: c.qtdReg,
        Texto: texto,
        UltTexto: '',
        Condicao: MagCombo_valor(c.id, 'txtCondicao'),
        Connection: c.connection,
        SQL: c.sql,
        SQLAlt: MagCombo_valor(c.id, 'SQLAlt'),
        CampoTexto: c.campoTexto,
        CampoCodigo: c.campoCodigo,
        CampoTexto1: c.colunas[0].campo, CampoTexto2: c.colunas[1].campo, CampoTexto3: c.colunas[2].campo,
        CampoTexto4: c.colunas[3].campo, CampoTexto5: c.colunas[4].campo,
        Format1: c.colunas[0].format, Format2: c.colunas[1].format, Format3: c.colunas[2].format,
        Format4: c.colunas[3].format, Format5: c.colunas[4].format,
        KEY: key || ''
    };
    var url = MagCombo_url, sep = '?', n;
    for (n in p) {
        if (Object.prototype.hasOwnProperty.call(p, n)) {
            url += sep + n + '=' + encodeURIComponent(p[n]);
            sep = '&';
        }
    }
    var pedido = ++MagCombo_pedido;
    var dono = c.id;
    var xhr = new XMLHttpRequest();
    xhr.open('GET', url, true);
    xhr.onreadystatechange = function () {
        if (xhr.readyState !== 4 || pedido !== MagCombo_pedido) { return; }
        if (!MagCombo_atual || MagCombo_atual.id !== dono) { return; }
        if (xhr.status !== 200) { return; }
        MagCombo_resposta(xhr);
    };
    xhr.send(null);
}

function MagCombo_tag(no, nome) {
    var l = no.getElementsByTagName(nome);
    return (l.length > 0 && l[0].firstChild) ? l[0].firstChild.nodeValue : '';
}

function MagCombo_resposta(xhr) {
    var doc = xhr.responseXML;
    if (!doc && window.DOMParser) {
        doc = new DOMParser().parseFromString(xhr.responseText, 'text/xml');
    }
    if (!doc) { return; }
    var erro = MagCombo_tag(doc, 'erro');
    if (erro === '2') {
        var href = MagCombo_tag(doc, 'href');
        if (href) { window.location.href = href; }
        return;
    }
    if (erro !== '0') {
        MagCombo_fecha();
        var msg = MagCombo_tag(doc, 'msgerr');
        if (msg) { alert(msg); }
        return;
    }
    var itens = doc.getElementsByTagName('item');
    MagCombo_itens = [];
    for (var i = 0; i < itens.length; i++) {
        MagCombo_itens.push({
            codigo: MagCombo_tag(itens[i], 'codigo'),
            texto: MagCombo_tag(itens[i], 'texto'),
            textos: [MagCombo_tag(itens[i], 'texto1'), MagCombo_tag(itens[i], 'texto2'), MagCombo_tag(itens[i], 'texto3'),
                     MagCombo_tag(itens[i], 'texto4'), MagCombo_tag(itens[i], 'texto5')]
        });
    }
    MagCombo_mostra();
}

var MagCombo_alinha = ['', 'left', 'center', 'right', 'justify'];

function MagCombo_celula(linha, texto, width, align) {
    var td = linha.insertCell(-1);
    td.appendChild(document.createTextNode(texto));
    if (width > 0) { td.style.width = width + 'px'; }
    if (align > 0 && align < MagCombo_alinha.length) { td.style.textAlign = MagCombo_alinha[align]; }
    td.style.whiteSpace = 'nowrap';
    return td;
}

function MagCombo_mostra() {
    var c = MagCombo_atual;
    var pnl = MagCombo_painel('magcombo_pnlPesquisa');
    var tab = MagCombo_painel('magcombo_tabPesCliente');
    var cab = MagCombo_painel('magcombo_tabPesCliente_Header');
    var txt = MagCombo_campo(c.id, 'txtTexto');
    if (!pnl || !tab || !txt) { return; }

    while (tab.rows.length > 0) { tab.deleteRow(0); }
    if (cab) { while (cab.rows.length > 0) { cab.deleteRow(0); } }

    var larg = parseInt(MagCombo_valor(c.id, 'ComboWidth'), 10) || c.widthCombo || txt.offsetWidth || 200;
    var temCab = c.header !== '';
    var k;
    for (k = 0; k < 5; k++) { if (c.colunas[k].header !== '') { temCab = true; } }
    if (cab && temCab) {
        var lc = cab.insertRow(-1);
        MagCombo_celula(lc, c.header, 0, 0);
        for (k = 0; k < 5; k++) {
            if (c.colunas[k].campo !== '') { MagCombo_celula(lc, c.colunas[k].header, c.colunas[k].width, c.colunas[k].align); }
        }
    }

    for (var i = 0; i < MagCombo_itens.length; i++) {
        var it = MagCombo_itens[i];
        var l = tab.insertRow(-1);
        l.setAttribute('MagCombo', '1');
        MagCombo_celula(l, it.texto, 0, 0);
        for (k = 0; k < 5; k++) {
            if (c.colunas[k].campo !== '') { MagCombo_celula(l, it.textos[k], c.colunas[k].width, c.colunas[k].align); }
        }
        l.style.cursor = 'pointer';
        l.onmousedown = (function (n) { return function () { MagCombo_escolhe(n); return false; }; })(i);
    }

    var r = txt.getBoundingClientRect();
    pnl.style.left = (r.left + (window.pageXOffset || document.documentElement.scrollLeft)) + 'px';
    pnl.style.top = (r.bottom + (window.pageYOffset || document.documentElement.scrollTop)) + 'px';
    pnl.style.width = larg + 'px';
    pnl.style.display = MagCombo_itens.length > 0 ? 'block' : 'none';

    var lista = MagCombo_campo(c.id, 'btnlista');
    var fecha = MagCombo_campo(c.id, 'btnfecha');
    if (MagCombo_itens.length > 0 && lista && fecha) {
        lista.style.display = 'none';
        fecha.style.display = '';
    }
    MagCombo_marca(MagCombo_itens.length > 0 ? 0 : -1);
}

function MagCombo_aberto() {
    var pnl = MagCombo_painel('magcombo_pnlPesquisa');
    return pnl && pnl.style.display !== 'none';
}

function MagCombo_marca(n) {
    var tab = MagCombo_painel('magcombo_tabPesCliente');
    if (!tab) { return; }
    if (MagCombo_sel >= 0 && MagCombo_sel < tab.rows.length) {
        tab.rows[MagCombo_sel].style.backgroundColor = '';
        tab.rows[MagCombo_sel].style.color = '';
    }
    MagCombo_sel = n;
    if (n >= 0 && n < tab.rows.length) {
        tab.rows[n].style.backgroundColor = '#316AC5';
        tab.rows[n].style.color = '#FFFFFF';
        var scroll = MagCombo_painel('magcombo_pnlScroll');
        if (scroll) {
            var lin = tab.rows[n];
            if (lin.offsetTop < scroll.scrollTop) { scroll.scrollTop = lin.offsetTop; }
            else if (lin.offsetTop + lin.offsetHeight > scroll.scrollTop + scroll.clientHeight) {
                scroll.scrollTop = lin.offsetTop + lin.offsetHeight - scroll.clientHeight;
            }
        }
    }
}

// Puts the chosen item in the combo: text, code and the extra columns, then runs the combo's
// onChange code.
function MagCombo_escolhe(n) {
    var c = MagCombo_atual;
    if (!c || n < 0 || n >= MagCombo_itens.length) { return; }
    var it = MagCombo_itens[n];
    MagCombo_poe(c.id, 'txtTexto', it.texto);
    MagCombo_poe(c.id, 'txtCodigo', it.codigo);
    for (var k = 0; k < 5; k++) { MagCombo_poe(c.id, 'txtTexto' + (k + 1), it.textos[k]); }
    c.textoInicial = it.texto;
    MagCombo_fecha();
    MagCombo_mudou(c.id);
}

function MagCombo_mudou(id) {
    var codigo = MagCombo_valor(id, 'txtOnChange');
    if (codigo) {
        try { (new Function(codigo))(); } catch (e) { }
    }
}

function MagCombo_fecha() {
    var pnl = MagCombo_painel('magcombo_pnlPesquisa');
    if (pnl) { pnl.style.display = 'none'; }
    if (MagCombo_timer) { clearTimeout(MagCombo_timer); MagCombo_timer = null; }
    if (MagCombo_atual) {
        var lista = MagCombo_campo(MagCombo_atual.id, 'btnlista');
        var fecha = MagCombo_campo(MagCombo_atual.id, 'btnfecha');
        if (fecha) { fecha.style.display = 'none'; }
        if (lista && MagCombo_atual.connection !== '') { lista.style.display = ''; }
    }
    MagCombo_sel = -1;
}

// Close image of the open list.
function btnfecha_onclick() {
    MagCombo_fecha();
}

// Typing: the text no longer names the chosen item, so its code is cleared, and the list is
// searched again from the new text shortly after the last key.
function txtTexto_onkeypress(event) {
    var e = event || window.event;
    var tecla = e.which || e.keyCode;
    if (tecla === 13) { return false; }
    if (!MagCombo_atual) { return true; }
    var id = MagCombo_atual.id;
    MagCombo_poe(id, 'txtCodigo', '');
    if (MagCombo_pesquisaDesligada()) { return true; }
    if (MagCombo_timer) { clearTimeout(MagCombo_timer); }
    MagCombo_timer = setTimeout(function () {
        MagCombo_timer = null;
        if (MagCombo_atual && MagCombo_atual.id === id) {
            MagCombo_busca(MagCombo_valor(id, 'txtTexto'), '');
        }
    }, 300);
    return true;
}

// Arrow keys move in the open list (or open it), Enter takes the highlighted item, Escape
// closes, Tab leaves (taking the highlighted item when the list is open). Backspace and Delete
// also change the text, so they search again like a typed key.
function txtTexto_keydown(event) {
    var e = event || window.event;
    var tecla = e.which || e.keyCode;
    if (!MagCombo_atual) { return true; }
    var aberto = MagCombo_aberto();
    switch (tecla) {
        case 40: // down
            if (!aberto) { ShowMagCombo(); return false; }
            if (MagCombo_sel < MagCombo_itens.length - 1) { MagCombo_marca(MagCombo_sel + 1); }
            return false;
        case 38: // up
            if (aberto && MagCombo_sel > 0) { MagCombo_marca(MagCombo_sel - 1); }
            return false;
        case 13: // enter
            if (aberto && MagCombo_sel >= 0) { MagCombo_escolhe(MagCombo_sel); return false; }
            return false;
        case 27: // escape
            if (aberto) { MagCombo_fecha(); return false; }
            return true;
        case 9: // tab
            if (aberto && MagCombo_sel >= 0) { MagCombo_escolhe(MagCombo_sel); }
            else { MagCombo_sai(); }
            return true;
        case 8: // backspace
        case 46: // delete
            return txtTexto_onkeypress(e);
    }
    return true;
}

// Leaving the combo without choosing: a combo that does not accept free text (NoMatch false)
// takes back its last chosen text; one that does keeps the text with no code.
function MagCombo_sai() {
    var c = MagCombo_atual;
    if (!c) { return; }
    MagCombo_fecha();
    var texto = MagCombo_valor(c.id, 'txtTexto');
    if (texto !== c.textoInicial && MagCombo_valor(c.id, 'txtCodigo') === '') {
        if (!c.noMatch) {
            MagCombo_poe(c.id, 'txtTexto', c.textoInicial);
        } else {
            MagCombo_mudou(c.id);
        }
    }
}

// A click outside the combo and its panel closes the list.
document.addEventListener('mousedown', function (ev) {
    if (!MagCombo_atual || !MagCombo_aberto()) { return; }
    var n = ev.target;
    while (n && n.getAttribute) {
        if (n.getAttribute('MagCombo') === '1' || n.id === MagCombo_atual.id + '_btnlista' ||
            n.id === MagCombo_atual.id + '_btnfecha') { return; }
        n = n.parentNode;
    }
    MagCombo_sai();
}, false);
