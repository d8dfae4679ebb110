// Client side of the MagCombo server control (MagCombo20.AspNet.VB.Controls.MagCombo) and of its
// results box (MagCombo20_Panel...MagCombo_panel, one per page). Only the five functions the
// control's markup calls are global: InitMagCombo, ShowMagCombo, txtTexto_onkeypress,
// txtTexto_keydown and btnfecha_onclick.
//
// For a combo whose client id is X the control renders X_txtTexto (the text box), X_btnlista /
// X_btnfecha (open / close images) and hidden fields (X_txtCodigo, X_txtTexto1..5, X_txtCondicao,
// X_SQLAlt, X_txtOnChange, X_txtFlagDisableSearch, X_ComboWidth, X_DisableCursor). Focus and the
// list button call InitMagCombo(X, QtdReg, Connection, SQL, CampoTexto, CampoCodigo, NoMatch,
// WidthCombo, Format, Header, then CampoTexto, Width, Format, Header, Align for columns 1..5).
// Connection, SQL, the condition and the field names come encrypted and go back to the service
// as they are:
//   ../_config/magcomboService.aspx?tipo=MAGCOMBO&QtdReg&Texto&UltTexto&Condicao&Connection&SQL&SQLAlt
//     &CampoTexto&CampoCodigo&CampoTexto1..5&Format1..5&KEY
// answers <xmldata><erro>0</erro><itens><item><codigo/><texto/><texto1/>..</item>..</itens></xmldata>
// (erro 1 + msgerr on a database error, erro 2 + href when the session has no database login).

var InitMagCombo, ShowMagCombo, txtTexto_onkeypress, txtTexto_keydown, btnfecha_onclick;

(function () {
    var url = '../_config/magcomboService.aspx';
    var atual = null;   // settings of the combo that has the focus
    var itens = [];     // items in the box
    var sel = -1;       // highlighted item
    var timer = null;
    var pedido = 0;     // number of the last request; older answers are dropped

    function campo(parte) { return document.getElementById(atual.id + '_' + parte); }
    function valor(parte) { var c = campo(parte); return c ? c.value : ''; }
    function poe(parte, v) { var c = campo(parte); if (c) { c.value = v; } }

    // The box's parts keep their fixed ids, maybe behind a naming-container prefix.
    function painel(nome) {
        return document.getElementById(nome) || document.querySelector('[id$="_' + nome + '"]');
    }

    function desligada() {
        var t = campo('txtTexto');
        return !atual || atual.connection === '' || valor('txtFlagDisableSearch') === '1' || !t || t.readOnly;
    }

    function aberto() {
        var p = painel('magcombo_pnlPesquisa');
        return p && p.style.display !== 'none';
    }

    // Asks the service; KEY UP/DOWN brings the one item before/after texto, added to the box.
    function busca(texto, key) {
        var c = atual, q = {
            tipo: 'MAGCOMBO', QtdReg: c.qtdReg, Texto: texto, UltTexto: '', Condicao: valor('txtCondicao'),
            Connection: c.connection, SQL: c.sql, SQLAlt: valor('SQLAlt'),
            CampoTexto: c.campoTexto, CampoCodigo: c.campoCodigo, KEY: key
        };
        for (var k = 0; k < 5; k++) {
            q['CampoTexto' + (k + 1)] = c.colunas[k].campo;
            q['Format' + (k + 1)] = c.colunas[k].format;
        }
        var s = url, sep = '?';
        for (var n in q) { s += sep + n + '=' + encodeURIComponent(q[n]); sep = '&'; }
        var meu = ++pedido, xhr = new XMLHttpRequest();
        xhr.open('GET', s, true);
        xhr.onreadystatechange = function () {
            if (xhr.readyState === 4 && meu === pedido && atual === c && xhr.status === 200) { resposta(xhr, key); }
        };
        xhr.send(null);
    }

    function tag(no, nome) {
        var l = no.getElementsByTagName(nome);
        return (l.length > 0 && l[0].firstChild) ? l[0].firstChild.nodeValue : '';
    }

    function resposta(xhr, key) {
        var doc = xhr.responseXML || new DOMParser().parseFromString(xhr.responseText, 'text/xml');
        var erro = tag(doc, 'erro');
        if (erro === '2') { window.location.href = tag(doc, 'href'); return; }
        if (erro !== '0') { fecha(); if (tag(doc, 'msgerr')) { alert(tag(doc, 'msgerr')); } return; }
        var l = doc.getElementsByTagName('item'), novos = [];
        for (var i = 0; i < l.length; i++) {
            novos.push({ codigo: tag(l[i], 'codigo'), texto: tag(l[i], 'texto'),
                textos: [tag(l[i], 'texto1'), tag(l[i], 'texto2'), tag(l[i], 'texto3'), tag(l[i], 'texto4'), tag(l[i], 'texto5')] });
        }
        if (key === 'DOWN') {
            if (novos.length > 0) { itens.push(novos[0]); mostra(itens.length - 1); }
        } else if (key === 'UP') {
            if (novos.length > 0) { itens.unshift(novos[0]); mostra(0); }
        } else {
            itens = novos;
            mostra(0);
        }
    }

    function celula(linha, texto, col) {
        var td = linha.insertCell(-1);
        td.appendChild(document.createTextNode(texto));
        td.style.whiteSpace = 'nowrap';
        td.style.paddingRight = '6px';
        if (col && col.width > 0) { td.style.width = col.width + 'px'; }
        if (col && col.align > 0) { td.style.textAlign = ['', 'left', 'center', 'right', 'justify'][col.align] || ''; }
    }

    // Fills the box under the text box with the items and highlights item n.
    function mostra(n) {
        var c = atual, pnl = painel('magcombo_pnlPesquisa'), tab = painel('magcombo_tabPesCliente');
        var cab = painel('magcombo_tabPesCliente_Header'), txt = campo('txtTexto'), k;
        if (!pnl || !tab || !txt) { return; }
        while (tab.rows.length > 0) { tab.deleteRow(0); }
        while (cab && cab.rows.length > 0) { cab.deleteRow(0); }
        if (itens.length === 0) { fecha(); return; }
        var temCab = c.header !== '';
        for (k = 0; k < 5; k++) { temCab = temCab || c.colunas[k].header !== ''; }
        if (cab && temCab) {
            var lc = cab.insertRow(-1);
            celula(lc, c.header, null);
            for (k = 0; k < 5; k++) { if (c.colunas[k].campo !== '') { celula(lc, c.colunas[k].header, c.colunas[k]); } }
        }
        for (var i = 0; i < itens.length; i++) {
            var l = tab.insertRow(-1);
            l.setAttribute('MagCombo', '1');
            l.style.cursor = 'pointer';
            celula(l, itens[i].texto, null);
            for (k = 0; k < 5; k++) { if (c.colunas[k].campo !== '') { celula(l, itens[i].textos[k], c.colunas[k]); } }
            l.onmousedown = (function (j) { return function () { escolhe(j); return false; }; })(i);
        }
        pnl.style.display = 'block';
        pnl.style.backgroundColor = '#FFFFFF';
        pnl.style.border = '1px solid #7F9DB9';
        pnl.style.width = (parseInt(valor('ComboWidth'), 10) || txt.offsetWidth) + 'px';
        tab.style.width = '100%';
        // place it under the text box, in the coordinates of the box's positioned parent
        var r = txt.getBoundingClientRect(), base = pnl.offsetParent, x = r.left, y = r.bottom;
        if (base && base !== document.body && base !== document.documentElement) {
            var b = base.getBoundingClientRect();
            x += base.scrollLeft - b.left; y += base.scrollTop - b.top;
        } else {
            x += window.pageXOffset; y += window.pageYOffset;
        }
        pnl.style.left = x + 'px';
        pnl.style.top = y + 'px';
        var lista = campo('btnlista'), fechaImg = campo('btnfecha');
        if (lista && fechaImg) { lista.style.display = 'none'; fechaImg.style.display = ''; }
        sel = -1;
        marca(n);
    }

    function marca(n) {
        var tab = painel('magcombo_tabPesCliente'), scroll = painel('magcombo_pnlScroll');
        if (sel >= 0 && sel < tab.rows.length) { tab.rows[sel].style.backgroundColor = ''; tab.rows[sel].style.color = ''; }
        sel = n;
        if (n < 0 || n >= tab.rows.length) { return; }
        var lin = tab.rows[n];
        lin.style.backgroundColor = '#316AC5';
        lin.style.color = '#FFFFFF';
        if (scroll) {
            if (lin.offsetTop < scroll.scrollTop) { scroll.scrollTop = lin.offsetTop; }
            else if (lin.offsetTop + lin.offsetHeight > scroll.scrollTop + scroll.clientHeight) {
                scroll.scrollTop = lin.offsetTop + lin.offsetHeight - scroll.clientHeight;
            }
        }
    }

    // The chosen item gives the combo its text, code and columns; then the combo's onChange runs.
    function escolhe(n) {
        var it = itens[n];
        poe('txtTexto', it.texto);
        poe('txtCodigo', it.codigo);
        for (var k = 0; k < 5; k++) { poe('txtTexto' + (k + 1), it.textos[k]); }
        atual.textoInicial = it.texto;
        fecha();
        mudou();
    }

    function mudou() {
        var codigo = valor('txtOnChange');
        if (codigo) { (new Function(codigo))(); }
    }

    function fecha() {
        var pnl = painel('magcombo_pnlPesquisa');
        if (pnl) { pnl.style.display = 'none'; }
        if (timer) { clearTimeout(timer); timer = null; }
        if (atual) {
            var lista = campo('btnlista'), fechaImg = campo('btnfecha');
            if (fechaImg) { fechaImg.style.display = 'none'; }
            if (lista && atual.connection !== '') { lista.style.display = ''; }
        }
        sel = -1;
    }

    // Leaving without choosing: a combo with NoMatch false takes back its last chosen text; one
    // with NoMatch true keeps the typed text (with no code) and runs its onChange.
    function sai() {
        fecha();
        if (valor('txtTexto') !== atual.textoInicial && valor('txtCodigo') === '') {
            if (atual.noMatch) { mudou(); } else { poe('txtTexto', atual.textoInicial); }
        }
    }

    InitMagCombo = function (id, qtdReg, connection, sql, campoTexto, campoCodigo, noMatch, widthCombo, format, header,
                             t1, w1, f1, h1, a1, t2, w2, f2, h2, a2, t3, w3, f3, h3, a3, t4, w4, f4, h4, a4, t5, w5, f5, h5, a5) {
        if (atual && atual.id !== id) { fecha(); }
        atual = {
            id: id, qtdReg: qtdReg, connection: connection, sql: sql, campoTexto: campoTexto, campoCodigo: campoCodigo,
            noMatch: noMatch, widthCombo: widthCombo, format: format, header: header,
            colunas: [{ campo: t1, width: w1, format: f1, header: h1, align: a1 },
                      { campo: t2, width: w2, format: f2, header: h2, align: a2 },
                      { campo: t3, width: w3, format: f3, header: h3, align: a3 },
                      { campo: t4, width: w4, format: f4, header: h4, align: a4 },
                      { campo: t5, width: w5, format: f5, header: h5, align: a5 }]
        };
        atual.textoInicial = valor('txtTexto');
    };

    // List button: opens the list at the text typed so far.
    ShowMagCombo = function () {
        if (desligada()) { return; }
        var txt = campo('txtTexto');
        txt.focus();
        busca(txt.value, '');
    };

    // Typing: the text no longer names the chosen item, so its code is cleared, and the list is
    // asked again from the new text shortly after the last key.
    txtTexto_onkeypress = function (event) {
        var tecla = event.which || event.keyCode;
        if (tecla === 13) { return false; }
        if (!atual) { return true; }
        poe('txtCodigo', '');
        if (desligada()) { return true; }
        var c = atual;
        if (timer) { clearTimeout(timer); }
        timer = setTimeout(function () {
            timer = null;
            if (atual === c) { busca(valor('txtTexto'), ''); }
        }, 300);
        return true;
    };

    // Down/Up move in the open list; past its last/first item they ask the service for the next/
    // previous one (KEY=DOWN/UP). Down opens a closed list. Enter takes the highlighted item,
    // Escape closes, Tab leaves. Backspace and Delete change the text like a typed key.
    txtTexto_keydown = function (event) {
        var tecla = event.which || event.keyCode;
        if (!atual || desligada()) { return tecla !== 13; }
        var a = aberto(), cursor = valor('DisableCursor') !== '1', livre = valor('txtTexto').charAt(0) !== '*';
        switch (tecla) {
            case 40:
                if (!cursor) { return true; }
                if (!a) { ShowMagCombo(); }
                else if (sel < itens.length - 1) { marca(sel + 1); }
                else if (livre) { busca(itens[itens.length - 1].texto, 'DOWN'); }
                return false;
            case 38:
                if (!cursor) { return true; }
                if (a && sel > 0) { marca(sel - 1); }
                else if (a && livre) { busca(itens[0].texto, 'UP'); }
                return false;
            case 13:
                if (a && sel >= 0) { escolhe(sel); }
                return false;
            case 27:
                if (a) { fecha(); return false; }
                return true;
            case 9:
                if (a && sel >= 0) { escolhe(sel); } else { sai(); }
                return true;
            case 8:
            case 46:
                return txtTexto_onkeypress(event);
        }
        return true;
    };

    // Close image of the open list.
    btnfecha_onclick = function () {
        fecha();
    };

    // A click outside the combo and its box closes the list.
    document.addEventListener('mousedown', function (ev) {
        if (!atual || !aberto()) { return; }
        for (var n = ev.target; n && n.getAttribute; n = n.parentNode) {
            if (n.getAttribute('MagCombo') === '1' || n.id === atual.id + '_btnlista' || n.id === atual.id + '_btnfecha') { return; }
        }
        sai();
    }, false);
})();
