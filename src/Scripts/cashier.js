/*
 * Page script of the WELNONO cashier screens: toolbar, message box, field tasks, the
 * business-options control (TTBusnOptions) and the denomination control (CyDenom).
 * The server talks to it through startup scripts (objTB.Build, FnDispMsg, FnExecuteTasks,
 * FnTaskGroupsProp, FnShowDenom, ...) and reads back hidden fields posted by the hidden buttons
 * btnToolHidden, btnGHUHidden and btnHdnErrMsg.
 */

function FnEl(id) { return document.getElementById(id); }
function FnVal(id) { var el = FnEl(id); return el ? (el.value || '') : ''; }
function FnSetVal(id, value) { var el = FnEl(id); if (el) el.value = value; }
function FnXmlEsc(s) { return String(s).replace(/&/g, '&amp;').replace(/</g, '&lt;').replace(/>/g, '&gt;'); }
function FnHtmlEsc(s) { return FnXmlEsc(s).replace(/"/g, '&quot;').replace(/'/g, '&#39;'); }

/* Posts the page through one of its hidden server buttons. */
function FnClickBtn(id) {
    var btn = FnEl(id);
    if (!btn) return;
    fnOnProcessStart();
    btn.click();
}

/* Posts the page with no server event: Page_Load recomputes the controls (e.g. DenomDet). */
function FnRefreshPage() {
    var f = document.forms[0];
    if (!f) return;
    if (f.__EVENTTARGET) f.__EVENTTARGET.value = '';
    if (f.__EVENTARGUMENT) f.__EVENTARGUMENT.value = '';
    fnOnProcessStart();
    f.submit();
}

/* ---------------------------------------------------------------- toolbar */

var objTB = {
    letters: 'NMVFCARDZLPGHUE',
    names: { N: 'Add', M: 'Modify', V: 'View', F: 'Draft', C: 'Confirm', A: 'Approve', R: 'Reject',
             D: 'Delete', Z: 'Cancel', L: 'Clear', P: 'Print', G: 'Get draft', H: 'History',
             U: 'Get unauthorised', E: 'Execute' },
    built: false,

    /* The access rights of the menu (ACR): the letters the user may use; "" = all. */
    rights: function () {
        var acr = FnVal('HdnStrTag');
        if (acr === '') acr = (FnVal('HdnPageQryStrVal').split('|')[3] || '');
        return acr;
    },

    Build: function (scrType) {
        var box = FnEl('TTToolBar');
        if (!box) return;
        var acr = this.rights(), i, l, btn;
        box.innerHTML = '';
        for (i = 0; i < this.letters.length; i++) {
            l = this.letters.charAt(i);
            if (acr !== '' && acr.indexOf(l) < 0) continue;
            btn = document.createElement('input');
            btn.type = 'button';
            btn.id = 'TB_' + l;
            btn.className = 'tbbtn';
            btn.value = this.names[l];
            btn.title = l;
            btn.onclick = (function (letter) { return function () { objTB.fnClick(letter); }; })(l);
            box.appendChild(btn);
        }
        box.setAttribute('data-scrtype', scrType || '');
        this.built = true;
    },

    /* Marks the current mode; HdnDynTlBrChange "<mode>#L|Y,L|N" switches single buttons. */
    fnChangeTBBtn: function (scrType) {
        var mode = FnVal('ToolTxt').slice(-1), i, btn, dyn, parts, items, kv;
        for (i = 0; i < this.letters.length; i++) {
            btn = FnEl('TB_' + this.letters.charAt(i));
            if (!btn) continue;
            btn.disabled = false;
            btn.className = (this.letters.charAt(i) === mode) ? 'tbbtn tbactive' : 'tbbtn';
        }
        dyn = FnVal('HdnDynTlBrChange');
        if (dyn !== '') {
            parts = dyn.split('#');
            if (parts[0] === FnVal('ToolTxt') && parts.length > 1) {
                items = parts[1].split(',');
                for (i = 0; i < items.length; i++) {
                    kv = items[i].split('|');
                    btn = FnEl('TB_' + kv[0]);
                    if (btn) btn.disabled = (kv[1] !== 'Y');
                }
            }
        }
    },

    fnClick: function (l) {
        var id;
        FnSetVal('PrevToolTxt', FnVal('ToolTxt'));
        FnSetVal('ToolTxt', l);
        if ('GHU'.indexOf(l) >= 0) {
            id = window.prompt(this.names[l] + ': transaction id', '');
            if (id === null || id.replace(/\s/g, '') === '') {
                FnSetVal('HdnErrMsgvalue', '1');
            } else {
                FnSetVal('HdnErrMsgvalue', '');
                FnSetVal('HDN_HDU_PK_ID', id.replace(/^\s+|\s+$/g, ''));
            }
            FnClickBtn('btnGHUHidden');
            return;
        }
        if (l === 'P') window.print();
        if (l === 'N') document.querySelectorAll('div.ttbo').forEach(function (bo) { FnSetVal(bo.id + '_HdnXML', ''); });
        FnClickBtn('btnToolHidden');
    }
};

function FnAfterTBaction(scrType) {
    objTB.Build(scrType);
    objTB.fnChangeTBBtn(scrType);
}

/* ---------------------------------------------------------------- messages */

/* The texts of an ERRMSG document: every leaf element except MSGBOXSET, in order. */
function FnMsgLines(errXml) {
    var lines = [], doc, root;
    try {
        doc = new DOMParser().parseFromString(errXml, 'text/xml');
        if (doc.getElementsByTagName('parsererror').length > 0) return [String(errXml)];
        root = doc.documentElement;
    } catch (e) {
        return [String(errXml)];
    }
    (function walk(node) {
        var c, hasEl = false, t;
        for (c = node.firstChild; c; c = c.nextSibling) {
            if (c.nodeType !== 1) continue;
            hasEl = true;
            if (c.nodeName.toUpperCase() === 'MSGBOXSET') continue;
            walk(c);
        }
        if (!hasEl && node !== root) {
            t = (node.textContent || '').replace(/^\s+|\s+$/g, '');
            if (t !== '') lines.push(t);
        }
    })(root);
    return lines;
}

/* Shows the in-page box #TTMsgBox with the lines and the buttons [{id, text, fn}]. */
function FnShowBox(title, lines, buttons, focusId) {
    var box = FnEl('TTMsgBox'), html, i;
    if (!box) {
        box = document.createElement('div');
        box.id = 'TTMsgBox';
        (document.forms[0] || document.body).appendChild(box);
    }
    html = '<div class="msgtitle">' + FnHtmlEsc(title || 'Alert') + '</div><div id="TTMsgText" class="msgtext">';
    for (i = 0; i < lines.length; i++) html += '<div>' + FnHtmlEsc(lines[i]) + '</div>';
    html += '</div><div class="msgbtns"></div>';
    box.innerHTML = html;
    for (i = 0; i < buttons.length; i++) {
        var b = document.createElement('input');
        b.type = 'button';
        b.id = buttons[i].id;
        b.value = buttons[i].text;
        b.onclick = buttons[i].fn;
        box.lastChild.appendChild(b);
    }
    box.className = 'msgbox';
    box.style.display = 'block';
    if (FnEl(focusId)) FnEl(focusId).focus();
}

function FnHideBox() {
    var box = FnEl('TTMsgBox');
    if (box) box.style.display = 'none';
}

/* The user's answer goes to HdnErrMsgvalue and is posted with btnHdnErrMsg. */
function FnMsgAnswer(value) {
    FnHideBox();
    FnSetVal('HdnErrMsgvalue', value);
    FnClickBtn('btnHdnErrMsg');
}

function FnDispMsg(errXml, a, b, btnType, title, flag, defFocus, defEvent) {
    var type = (btnType || '').toLowerCase(), focus = (defFocus || '').toLowerCase();
    fnOnProcessEnd();
    if (type === 'yesno') {
        FnShowBox(title, FnMsgLines(errXml), [
            { id: 'TTMsgYes', text: 'Yes', fn: function () { FnMsgAnswer('Y'); } },
            { id: 'TTMsgNo', text: 'No', fn: function () { FnMsgAnswer('N'); } }
        ], focus === 'no' ? 'TTMsgNo' : 'TTMsgYes');
    } else {
        FnShowBox(title, FnMsgLines(errXml), [
            { id: 'TTMsgOk', text: 'OK', fn: function () { FnMsgAnswer('OK'); } }
        ], 'TTMsgOk');
    }
}

function FnSessionEnded() {
    FnShowBox('Session', ['Your session has ended. Please log in again.'], [
        { id: 'TTMsgOk', text: 'OK', fn: function () { FnLinkUp('/UI_login.aspx'); } }
    ], 'TTMsgOk');
}

/* Opens a URL in the top window. */
function FnLinkUp(url) {
    try { window.top.location.href = url; } catch (e) { window.location.href = url; }
}

/* ---------------------------------------------------------------- busy indicator */

function fnOnProcessStart() {
    var el = FnEl('sbProcess');
    if (el) el.innerHTML = 'Processing...';
    if (document.body) document.body.className = 'busy';
}

function fnOnProcessEnd() {
    var el = FnEl('sbProcess');
    if (el) el.innerHTML = '';
    if (document.body) document.body.className = '';
}

/* ---------------------------------------------------------------- tasks of the business layer */

function FnRowOf(el) {
    while (el && el.nodeName !== 'TR') el = el.parentNode;
    return el;
}

function FnExecuteTasks(task) {
    var tr;
    switch (task) {
        case 'HideIDHCHK':
            tr = FnRowOf(FnEl('CHKChkForIDH'));
            if (tr) tr.style.display = 'none';
            break;
        case 'HideKeyFlds':
            break;
    }
}

/* "true"/"y"/"yes"/"1" -> true, "false"/"n"/"no"/"0" -> false, anything else -> null (no change). */
function FnFlag(v) {
    v = String(v || '').toLowerCase();
    if (v === 'true' || v === 'y' || v === 'yes' || v === '1') return true;
    if (v === 'false' || v === 'n' || v === 'no' || v === '0') return false;
    return null;
}

function FnTaskGroupsProp(ctlId, enable, visible, readonly, rowhide, clearctl) {
    var el = FnEl(ctlId), f, tr;
    if (!el) return;
    f = FnFlag(enable);
    if (f !== null) el.disabled = !f;
    f = FnFlag(visible);
    if (f !== null) el.style.display = f ? '' : 'none';
    f = FnFlag(readonly);
    if (f !== null) el.readOnly = f;
    f = FnFlag(rowhide);
    if (f !== null) { tr = FnRowOf(el); if (tr) tr.style.display = f ? 'none' : ''; }
    if (FnFlag(clearctl) === true) {
        if (el.type === 'checkbox' || el.type === 'radio') el.checked = false;
        else if (el.nodeName === 'SELECT') el.selectedIndex = 0;
        else if ('value' in el) el.value = '';
    }
}

/* ---------------------------------------------------------------- numeric inputs */

function fnOnFocusTTBsn(el, ev) {
    el.className = el.className.replace('textfocusout', 'textfocusin');
}

function fnOnLostFocus(el, fmt, ev) {
    el.className = el.className.replace('textfocusin', 'textfocusout');
}

/* Lets through digits and (allowDec "Y") one decimal point with at most dec decimals, up to max. */
function fnNumkeypress(el, dec, x, max, allowDec, ev) {
    ev = ev || window.event;
    var k = ev.key, ok, start, end, next, parts;
    if (!k || k.length !== 1 || ev.ctrlKey || ev.metaKey || ev.altKey) return true;
    ok = /[0-9]/.test(k) || (k === '.' && allowDec === 'Y' && el.value.indexOf('.') < 0);
    if (ok) {
        start = el.selectionStart == null ? el.value.length : el.selectionStart;
        end = el.selectionEnd == null ? el.value.length : el.selectionEnd;
        next = el.value.slice(0, start) + k + el.value.slice(end);
        parts = next.split('.');
        if (parts.length > 1 && parts[1].length > dec) ok = false;
        if (Number(next) > max) ok = false;
    }
    if (!ok) {
        if (ev.preventDefault) ev.preventDefault();
        ev.returnValue = false;
    }
    return ok;
}

/* Removes anything but digits and the first decimal point (pasted text). */
function fnNumonly(el, neg, ev) {
    var v = el.value, c = v.replace(/[^0-9.]/g, ''), i = c.indexOf('.');
    if (i >= 0) c = c.slice(0, i + 1) + c.slice(i + 1).replace(/\./g, '');
    if (c !== v) el.value = c;
}

/* ---------------------------------------------------------------- amounts */

/* Text to number: "" -> 0, NaN when it is not a number. */
function FnNum(v) {
    v = String(v == null ? '' : v).replace(/,/g, '').replace(/^\s+|\s+$/g, '');
    if (v === '') return 0;
    return /^-?(\d+\.?\d*|\.\d+)$/.test(v) ? Number(v) : NaN;
}

/* Hundredths to text, invariant, no thousands separators: 150000 -> "1500", 25 -> "0.25". */
function FnFmtCents(cents) { return String(Math.round(cents) / 100); }

/* ---------------------------------------------------------------- business options (TTBusnOptions) */

/* Rows of a DataSet XML: [{tag, cols: [[name, value], ...]}, ...]. */
function FnBOParse(xml) {
    var rows = [], doc, r, c, row;
    if (!xml || xml.replace(/\s/g, '') === '') return rows;
    doc = new DOMParser().parseFromString(xml, 'text/xml');
    if (doc.getElementsByTagName('parsererror').length > 0) return rows;
    for (r = doc.documentElement.firstChild; r; r = r.nextSibling) {
        if (r.nodeType !== 1) continue;
        row = { tag: r.nodeName, cols: [] };
        for (c = r.firstChild; c; c = c.nextSibling) {
            if (c.nodeType === 1) row.cols.push([c.nodeName, c.textContent]);
        }
        rows.push(row);
    }
    return rows;
}

function FnBOXml(rows) {
    var s = '', i, j, n;
    if (rows.length === 0) return '';
    for (i = 0; i < rows.length; i++) {
        s += '<' + rows[i].tag + '>';
        for (j = 0; j < rows[i].cols.length; j++) {
            n = rows[i].cols[j][0];
            s += '<' + n + '>' + FnXmlEsc(rows[i].cols[j][1]) + '</' + n + '>';
        }
        s += '</' + rows[i].tag + '>';
    }
    return '<NewDataSet>' + s + '</NewDataSet>';
}

function FnBOCol(row, name) {
    for (var j = 0; j < row.cols.length; j++) if (row.cols[j][0] === name) return row.cols[j][1];
    return '';
}

function FnBOHeads(boId) {
    var div = FnEl(boId), h = div ? (div.getAttribute('data-heads') || '') : '';
    return h === '' ? [] : h.split(',');
}

function FnBOHidden(boId) { return FnEl(boId + '_HdnXML'); }

/* The amount of the row being entered: the sum of the GL-head inputs. */
function FnBOCalcRow(boId) {
    var heads = FnBOHeads(boId), sum = 0, i, n;
    for (i = 0; i < heads.length; i++) {
        n = FnNum(FnVal(boId + '_TXT' + heads[i]));
        if (!isNaN(n)) sum += Math.round(n * 100);
    }
    FnSetVal(boId + '_TXTTxnAmount', FnFmtCents(sum));
}

function FnBOMsg(boId, text) {
    var el = FnEl(boId + '_Msg');
    if (el) el.innerHTML = FnHtmlEsc(text);
}

/* Appends one row (CyID, Option, TxnAmount, one column per GL head) to the control's GetXML. */
function FnBOAdd(boId) {
    var div = FnEl(boId), hdn = FnBOHidden(boId), heads = FnBOHeads(boId);
    var cols, sum = 0, i, n, inp, rows;
    if (!div || !hdn || heads.length === 0) return;
    FnBOMsg(boId, '');
    if ((div.getAttribute('data-cy') || '') === '') { FnBOMsg(boId, 'Select the currency first.'); return; }
    cols = [['CyID', div.getAttribute('data-cy')], ['Option', div.getAttribute('data-option') || ''], ['TxnAmount', '']];
    for (i = 0; i < heads.length; i++) {
        inp = FnEl(boId + '_TXT' + heads[i]);
        n = FnNum(inp ? inp.value : '');
        if (isNaN(n)) { FnBOMsg(boId, 'Enter a number for ' + heads[i].replace(/_/g, ' ') + '.'); return; }
        cols.push([heads[i], FnFmtCents(Math.round(n * 100))]);
        sum += Math.round(n * 100);
    }
    if (sum === 0) { FnBOMsg(boId, 'Enter an amount.'); return; }
    cols[2][1] = FnFmtCents(sum);
    rows = FnBOParse(hdn.value);
    rows.push({ tag: 'Table', cols: cols });
    hdn.value = FnBOXml(rows);
    for (i = 0; i < heads.length; i++) FnSetVal(boId + '_TXT' + heads[i], '');
    FnSetVal(boId + '_TXTTxnAmount', '');
    FnBORender(boId);
    FnBOChanged(boId);
}

function FnBODelete(boId, index) {
    var hdn = FnBOHidden(boId), rows;
    if (!hdn) return;
    rows = FnBOParse(hdn.value);
    rows.splice(index, 1);
    hdn.value = FnBOXml(rows);
    FnBORender(boId);
    FnBOChanged(boId);
}

/* Draws the rows table and the total from GetXML. */
function FnBORender(boId) {
    var div = FnEl(boId), tbl = FnEl(boId + '_GrdTrans'), hdn = FnBOHidden(boId);
    var heads = FnBOHeads(boId), edit, rows, html = '', total = 0, i, j, n;
    if (!div || !tbl || !hdn) return;
    edit = div.getAttribute('data-edit') === 'Y';
    rows = FnBOParse(hdn.value);
    if (rows.length > 0) {
        html = '<tr class="bohead"><td>Currency</td><td>Option</td>';
        for (j = 0; j < heads.length; j++) html += '<td>' + FnHtmlEsc(heads[j].replace(/_/g, ' ')) + '</td>';
        html += '<td>Amount</td>' + (edit ? '<td></td>' : '') + '</tr>';
    }
    for (i = 0; i < rows.length; i++) {
        html += '<tr id="' + boId + '_Row' + i + '"><td>' + FnHtmlEsc(FnBOCol(rows[i], 'CyID')) + '</td><td>' + FnHtmlEsc(FnBOCol(rows[i], 'Option')) + '</td>';
        for (j = 0; j < heads.length; j++) html += '<td class="num">' + FnHtmlEsc(FnBOCol(rows[i], heads[j])) + '</td>';
        html += '<td class="num">' + FnHtmlEsc(FnBOCol(rows[i], 'TxnAmount')) + '</td>';
        if (edit) html += '<td><a href="javascript:void(0)" id="' + boId + '_Del' + i + '" onclick="FnBODelete(\'' + boId + '\',' + i + ');return false;">Delete</a></td>';
        html += '</tr>';
        n = FnNum(FnBOCol(rows[i], 'TxnAmount'));
        if (!isNaN(n)) total += Math.round(n * 100);
    }
    tbl.innerHTML = html;
    if (FnEl(boId + '_Total')) FnEl(boId + '_Total').innerHTML = FnFmtCents(total);
}

/* After the rows change, a page that counts denominations (body data-denomrefresh="Y") posts
   back so that the server works out DenomDet from the rows and lays out the counting table. */
function FnBOChanged(boId) {
    var div = FnEl(boId), tbls = document.querySelectorAll('table.cydenom'), i;
    if (!div || div.getAttribute('data-denreq') !== 'Y' || document.body.getAttribute('data-denomrefresh') !== 'Y'
        || tbls.length === 0) return;
    /* With no rows left the server keeps the old DenomDet: nothing is left to count. */
    if (FnBOParse(FnBOHidden(boId).value).length === 0) {
        for (i = 0; i < tbls.length; i++) {
            FnSetVal(tbls[i].getAttribute('data-ctrl') + '_HdnDenomDet', '');
            FnSetVal(tbls[i].getAttribute('data-ctrl') + '_HdnDenomXml', '');
            FnSetVal(tbls[i].getAttribute('data-ctrl') + '_HdnDenomTot', '');
            FnSetVal(tbls[i].getAttribute('data-ctrl') + '_HdnResult', '');
        }
    }
    FnRefreshPage();
}

function FnBOInit(boId) {
    FnBORender(boId);
}

/* Appropriation of the rows: nothing to share out here, the rows are redrawn. */
function FnAppropriate(a, boId) {
    if (FnEl(boId)) FnBORender(boId);
}

/* Pending appropriations are not kept; ShowPending only travels with the record. */
function FnShowPendingDet(boId) {
}

/* ---------------------------------------------------------------- denominations (CyDenom) */

/* The counting table of an element inside it, of the table itself or of a control id. */
function FnDenomTable(x) {
    var el = (typeof x === 'string') ? FnEl(x + '_DenTbl') : x;
    while (el && !(el.nodeName === 'TABLE' && /\bcydenom\b/.test(el.className))) el = el.parentNode;
    return el;
}

/* Works out each currency's counted total and keeps SetDenomXml, SetDenomTot and GetResult. */
function FnDenomCalc(x) {
    var tbl = FnDenomTable(x), ctrl, bodies, rows = [], grand = 0, ok = true, i, j, inputs, amt, tot, cnt, den, v, cy;
    if (!tbl) return;
    ctrl = tbl.getAttribute('data-ctrl');
    bodies = tbl.getElementsByTagName('tbody');
    for (i = 0; i < bodies.length; i++) {
        if (!/\bdency\b/.test(bodies[i].className)) continue;
        cy = bodies[i].getAttribute('data-cy');
        amt = Math.round(FnNum(bodies[i].getAttribute('data-amount')) * 100);
        tot = 0;
        inputs = bodies[i].getElementsByTagName('input');
        for (j = 0; j < inputs.length; j++) {
            cnt = FnNum(inputs[j].value);
            cnt = (isNaN(cnt) || cnt < 0) ? 0 : Math.floor(cnt);
            den = inputs[j].getAttribute('data-denom');
            v = Math.round(FnNum(den) * 100) * cnt;
            tot += v;
            if (FnEl(inputs[j].id.replace(/_CNT$/, '_VAL'))) FnEl(inputs[j].id.replace(/_CNT$/, '_VAL')).innerHTML = FnFmtCents(v);
            if (cnt > 0) rows.push('<Table><CyID>' + FnXmlEsc(cy) + '</CyID><Denom>' + den + '</Denom><Cnt>' + cnt + '</Cnt></Table>');
        }
        if (FnEl(ctrl + '_' + cy + '_TOT')) FnEl(ctrl + '_' + cy + '_TOT').innerHTML = FnFmtCents(tot);
        if (FnEl(ctrl + '_' + cy + '_DIF')) FnEl(ctrl + '_' + cy + '_DIF').innerHTML = FnFmtCents(amt - tot);
        bodies[i].className = (tot === amt) ? 'dency denok' : 'dency';
        if (tot !== amt) ok = false;
        grand += tot;
    }
    FnSetVal(ctrl + '_HdnDenomXml', rows.length > 0 ? '<NewDataSet>' + rows.join('') + '</NewDataSet>' : '');
    FnSetVal(ctrl + '_HdnDenomTot', tbl.getElementsByTagName('tbody').length > 0 ? FnFmtCents(grand) : '');
    FnSetVal(ctrl + '_HdnResult', tbl.getElementsByTagName('tbody').length > 0 ? (ok ? 'Y' : 'N') : '');
}

/* Puts the counts of SetDenomXml back into the inputs and recomputes. With no currency to count
   the hidden fields are left as they came from the server. */
function FnDenomInit(ctrlId) {
    var tbl = FnDenomTable(ctrlId), rows, inputs, i, j;
    if (!tbl || tbl.getElementsByTagName('tbody').length === 0) return;
    rows = FnBOParse(FnVal(ctrlId + '_HdnDenomXml'));
    inputs = tbl.getElementsByTagName('input');
    for (j = 0; j < inputs.length; j++) {
        for (i = 0; i < rows.length; i++) {
            if (FnBOCol(rows[i], 'CyID') === inputs[j].getAttribute('data-cy')
                && FnNum(FnBOCol(rows[i], 'Denom')) === FnNum(inputs[j].getAttribute('data-denom'))) {
                inputs[j].value = FnBOCol(rows[i], 'Cnt');
            }
        }
    }
    FnDenomCalc(tbl);
}

/* Replaces the counting table with HTML sent by a web service (TBLCONTROL.DENCtrl) and, when
   given, the DenomDet it was made from. */
function FnSetDenomCtrl(ctrlId, html, denomDet) {
    var div = FnEl(ctrlId + '_DenDiv');
    if (!div) return;
    div.innerHTML = html;
    if (denomDet != null) FnSetVal(ctrlId + '_HdnDenomDet', denomDet);
    FnDenomInit(ctrlId);
    if (FnDenomTable(ctrlId)) FnDenomCalc(FnDenomTable(ctrlId));
}

/* Shows the denomination controls of the page with the counts already entered. */
function FnShowDenom() {
    var tbls = document.querySelectorAll('table.cydenom'), i;
    for (i = 0; i < tbls.length; i++) {
        tbls[i].parentNode.style.display = '';
        FnDenomInit(tbls[i].getAttribute('data-ctrl'));
    }
}

/* ---------------------------------------------------------------- GetIt */

function FnGetIt() {
    FnClickBtn('btnGetIt');
}

/* ---------------------------------------------------------------- page start */

document.addEventListener('DOMContentLoaded', function () {
    var bos = document.querySelectorAll('div.ttbo'), i, t;
    if (!objTB.built) {
        t = FnVal('HdnScrType') || 'N';
        objTB.Build(t);
        objTB.fnChangeTBBtn(t);
    }
    for (i = 0; i < bos.length; i++) FnBOInit(bos[i].id);
    FnShowDenom();
});
