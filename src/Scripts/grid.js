/*
 * The operations grid (Grid.ascx) and the AJAX client of the cashier web services
 * (OM_CSHInstLdgr.asmx / OM_CSHInstLgr.asmx, chosen by the page's variable TTService).
 * Uses cashier.js: FnEl, FnVal, FnSetVal, FnHtmlEsc, FnXmlEsc, FnShowBox, FnHideBox, FnMsgLines,
 * fnOnProcessStart/End, FnBOParse, FnBOXml, FnBORender, FnBOCalcRow, FnSetDenomCtrl.
 *
 * The grid's values live in its hidden inputs <grid>_hdnGridXml, _hdnRecNo, _hdnRecCnt,
 * _hdnTotXml, _hdnDelRows; its table is <grid>_Tbl, rows <grid>_R<n> (n from 1).
 * Grid XML: <NewDataSet><ITEMDET OprtnName BrID AcctID Amount Cy XMLStr OprtnID PrdID GrdRecStatus/>…
 */

if (typeof TTService === 'undefined') var TTService = '/OM_CSHInstLdgr.asmx';

/* gridId -> { prefix, bindings: [[control id, column], ...], addBtn, mode } */
var TTGrids = {};

/* ---------------------------------------------------------------- grid */

/* Rows of a grid XML: [{column: value}], attribute or element form. */
function gridRows(xml) {
    var rows = [], doc, r, a, c, row;
    if (!xml || xml.replace(/\s/g, '') === '') return rows;
    doc = new DOMParser().parseFromString(xml, 'text/xml');
    if (doc.getElementsByTagName('parsererror').length > 0) return rows;
    for (r = doc.documentElement.firstChild; r; r = r.nextSibling) {
        if (r.nodeType !== 1) continue;
        row = {};
        for (a = 0; a < r.attributes.length; a++) row[r.attributes[a].name] = r.attributes[a].value;
        for (c = r.firstChild; c; c = c.nextSibling) if (c.nodeType === 1) row[c.nodeName] = c.textContent;
        rows.push(row);
    }
    return rows;
}

function gridCell(row, name) { return row[name] == null ? '' : row[name]; }

/* Rebuilds the grid's table from its XML (the same table Grid.ascx.vb renders). */
function gridRender(gridId) {
    var box = FnEl(gridId), tbl = FnEl(gridId + '_Tbl'), rows, recNo, html, i, n, div;
    if (!box) return;
    rows = gridRows(FnVal(gridId + '_hdnGridXml'));
    recNo = FnVal(gridId + '_hdnRecNo');
    html = '<table id="' + gridId + '_Tbl" class="TTGridTbl" width="100%" border="1" cellspacing="0" cellpadding="2">'
        + '<tr class="THeading"><th>Operation</th><th>Branch</th><th>Account</th><th>Amount</th><th>Currency</th></tr>';
    for (i = 0; i < rows.length; i++) {
        n = i + 1;
        html += '<tr id="' + gridId + '_R' + n + '" class="TTGridRow' + (String(n) === recNo ? ' TTGridSel' : '')
            + '" onclick="gridRowClick(\'' + gridId + '\',' + n + ');">'
            + '<td>' + FnHtmlEsc(gridCell(rows[i], 'OprtnName')) + '</td><td>' + FnHtmlEsc(gridCell(rows[i], 'BrID')) + '</td>'
            + '<td>' + FnHtmlEsc(gridCell(rows[i], 'AcctID')) + '</td><td align="right">' + FnHtmlEsc(gridCell(rows[i], 'Amount')) + '</td>'
            + '<td>' + FnHtmlEsc(gridCell(rows[i], 'Cy')) + '</td></tr>';
    }
    html += '</table>';
    if (tbl) {
        div = document.createElement('div');
        div.innerHTML = html;
        tbl.parentNode.replaceChild(div.firstChild, tbl);
    } else {
        box.insertAdjacentHTML('beforeend', html);
    }
    FnSetVal(gridId + '_hdnRecCnt', String(rows.length));
}

/* Replaces the grid's XML (e.g. from a web-service reply) and redraws it. */
function gridSetXml(gridId, xml) {
    FnSetVal(gridId + '_hdnGridXml', xml);
    FnSetVal(gridId + '_hdnRecNo', '');
    gridRender(gridId);
}

/* Binds page controls to grid columns: bindings "CtrlId.Column:CtrlId.Column…". */
function gridLoad(gridId, prefix, bindings, addBtnId, mode) {
    var list = [], parts = (bindings || '').split(':'), i, p;
    for (i = 0; i < parts.length; i++) {
        p = parts[i].split('.');
        if (p.length === 2 && p[0] !== '') list.push([p[0], p[1]]);
    }
    TTGrids[gridId] = { prefix: prefix, bindings: list, addBtn: addBtnId, mode: mode };
    gridRender(gridId);
}

/* After gridLoad: the selected row is marked again. */
function aftergridLoad(gridId, evt) {
    var recNo = FnVal(gridId + '_hdnRecNo');
    if (recNo !== '' && FnEl(gridId + '_R' + recNo)) gridMark(gridId, recNo);
}

function gridMark(gridId, recNo) {
    var tbl = FnEl(gridId + '_Tbl'), rows, i;
    if (!tbl) return;
    rows = tbl.getElementsByTagName('tr');
    for (i = 0; i < rows.length; i++) {
        if (/\bTTGridRow\b/.test(rows[i].className)) {
            rows[i].className = (rows[i].id === gridId + '_R' + recNo) ? 'TTGridRow TTGridSel' : 'TTGridRow';
        }
    }
}

function gridEnabled(gridId) {
    var box = FnEl(gridId);
    return box && box.getAttribute('data-enabled') !== 'N';
}

/* A row click selects the row (GetRecNo), fills the bound controls and the business options. */
function gridRowClick(gridId, recNo) {
    var cfg = TTGrids[gridId], row = gridRows(FnVal(gridId + '_hdnGridXml'))[recNo - 1], oldOpr, oldAcct, i, el;
    if (!row || !gridEnabled(gridId)) return;
    FnSetVal(gridId + '_hdnRecNo', String(recNo));
    gridMark(gridId, recNo);
    oldOpr = FnVal('TXTOprID');
    oldAcct = FnVal('TXTAcctID');
    if (cfg) {
        for (i = 0; i < cfg.bindings.length; i++) {
            el = FnEl(cfg.bindings[i][0]);
            if (el) el.value = gridCell(row, cfg.bindings[i][1]);
        }
    }
    FnBASyncCy();
    if (FnVal('TXTAcctID') !== oldAcct) FnAcctChange();
    if (FnVal('TXTOprID') !== oldOpr) {
        FnOprChange(function () { FnBOFill(gridId); });
    } else {
        FnBOFill(gridId);
    }
}

/* Disables the grid's add button and the row selection. */
function fnDisableGrdBtn() {
    var id, btn;
    for (id in TTGrids) {
        btn = FnEl(TTGrids[id].addBtn);
        if (btn) btn.disabled = true;
        if (FnEl(id)) FnEl(id).setAttribute('data-enabled', 'N');
    }
}

/* Shows or hides a container (View all). */
function FnGridToggle(divId) {
    var div = FnEl(divId);
    if (div) div.style.display = (div.style.display === 'none') ? '' : 'none';
}

/* ---------------------------------------------------------------- messages */

/* Shows an ERRMSG (or a plain text) in the page's message box; OK only closes it (an answer
   posted with btnHdnErrMsg would reload the screen from the server's copy). */
function FnAjaxMsg(errXml) {
    fnOnProcessEnd();
    FnShowBox('Alert', FnMsgLines(errXml), [
        { id: 'TTMsgOk', text: 'OK', fn: function () { FnHideBox(); } }
    ], 'TTMsgOk');
}

/* ---------------------------------------------------------------- envelope */

function FnXmlChild(parent, name, create) {
    var c;
    if (!parent) return null;
    for (c = parent.firstChild; c; c = c.nextSibling) if (c.nodeType === 1 && c.nodeName === name) return c;
    if (!create) return null;
    c = parent.ownerDocument.createElement(name);
    parent.appendChild(c);
    return c;
}

/* The dataset table of an envelope (TTMSG/DSFLDS/DETAIL/<table>). */
function FnEnvTable(doc, table, create) {
    return FnXmlChild(FnXmlChild(FnXmlChild(doc.documentElement, 'DSFLDS', false), 'DETAIL', false), table, create);
}

function FnEnvGet(doc, table, col) {
    var c = FnXmlChild(FnEnvTable(doc, table, false), col, false);
    return c ? c.textContent : '';
}

function FnEnvSet(doc, table, col, value) {
    var t = FnEnvTable(doc, table, true);
    if (t) FnXmlChild(t, col, true).textContent = value;
}

function FnEnvSetVar(doc, name, value) {
    var vars = doc.getElementsByTagName('ENTVAR'), i;
    for (i = 0; i < vars.length; i++) {
        if (vars[i].getAttribute('NAME') === name) { vars[i].textContent = value; return; }
    }
}

function FnSelVal(id) {
    var el = FnEl(id);
    if (!el) return '';
    if (el.nodeName === 'SELECT') return el.selectedIndex >= 0 ? el.options[el.selectedIndex].value : '';
    return el.value || '';
}

/* The rows of the business-options control, each with the operation's details
   (AcctID, BrID, OprID, PrdID, OprtnName, InsGrpSlNo 1..n, IsIDH, Prdid). */
function FnBABatch(boId) {
    var rows = FnBOParse(FnVal(boId + '_HdnXML')), add, i, j, k, found;
    var name = FnVal('HDNOprtnName') || FnVal('DTXTOprID') || FnVal('TXTOprID');
    for (i = 0; i < rows.length; i++) {
        add = [['AcctID', FnVal('TXTAcctID')], ['BrID', FnVal('TXTBrID')], ['OprID', FnVal('TXTOprID')], ['PrdID', FnVal('HDNPrdID')],
               ['OprtnName', name], ['InsGrpSlNo', String(i + 1)], ['IsIDH', 'N'], ['Prdid', FnVal('HDNPrdID')]];
        for (k = 0; k < add.length; k++) {
            found = false;
            for (j = 0; j < rows[i].cols.length; j++) {
                if (rows[i].cols[j][0] === add[k][0]) { rows[i].cols[j][1] = add[k][1]; found = true; }
            }
            if (!found) rows[i].cols.push(add[k]);
        }
    }
    return FnBOXml(rows);
}

/* The envelope of Hdnxml with the screen's current values merged in. */
function FnBAEnvelope(gridId, boXml) {
    var doc = new DOMParser().parseFromString(FnVal('Hdnxml'), 'text/xml'), qs = FnVal('HdnPageQryStrVal').split('|'), err;
    if (doc.getElementsByTagName('parsererror').length > 0 || doc.documentElement.nodeName !== 'TTMSG') return null;
    if (qs[0]) FnEnvSetVar(doc, 'evMnuId', qs[0]);
    if (qs.length > 1 && qs[1]) FnEnvSetVar(doc, 'evScrId', qs[1]);
    if (FnVal('ToolTxt') !== '') FnEnvSetVar(doc, 'evOprtnTag', FnVal('ToolTxt'));
    FnEnvSet(doc, 'CSH_tInstLdgrHdr', 'CVType', FnSelVal('CBOCVType'));
    FnEnvSet(doc, 'CSH_tInstLdgrHdr', 'OprID', FnVal('TXTOprID'));
    FnEnvSet(doc, 'CSH_tInstLdgrHdr', 'AcctID', FnVal('TXTAcctID'));
    FnEnvSet(doc, 'CSH_tInstLdgrHdr', 'BrID', FnVal('TXTBrID'));
    FnEnvSet(doc, 'CSH_tInstLdgrHdr', 'CyID', FnSelVal('CBOCyID'));
    FnEnvSet(doc, 'CSH_tInstLdgrHdr', 'PrdID', FnVal('HDNPrdID'));
    FnEnvSet(doc, 'TBLCONTROL', 'BOXML', boXml);
    FnEnvSet(doc, 'TBLCONTROL', 'OprtnDet_GrdXml', FnVal('HDNOprtnDetl'));
    FnEnvSet(doc, 'TBLCONTROL', 'OprtnDet_GetRecNo', FnVal(gridId + '_hdnRecNo'));
    FnEnvSet(doc, 'TBLCONTROL', 'CSHDenmDetl_DenomDet', FnVal('DENCSHDenmDetl_HdnDenomDet'));
    FnEnvSet(doc, 'TBLCONTROL', 'CSHDenmDetl_DenomXml', FnVal('DENCSHDenmDetl_HdnDenomXml'));
    FnEnvSet(doc, 'TBLCONTROL', 'CSHDenmDetl_DenomTot', FnVal('DENCSHDenmDetl_HdnDenomTot'));
    FnEnvSet(doc, 'TBLCONTROL', 'CSHDenmDetl_DenomResult', FnVal('DENCSHDenmDetl_HdnResult'));
    err = FnXmlChild(doc.documentElement, 'ERRMSG', true);
    while (err.firstChild) err.removeChild(err.firstChild);
    return new XMLSerializer().serializeToString(doc);
}

/* ---------------------------------------------------------------- web service */

/* POSTs FnCallFrmUIEvent and calls done(status, envelope document) on an answer; a CatchMsg,
   an HTTP error or a failed status shows its message. */
function FnCallUIEvent(xml, ctrlName, eventName, done) {
    var req = new XMLHttpRequest();
    fnOnProcessStart();
    req.open('POST', TTService + '/FnCallFrmUIEvent', true);
    req.setRequestHeader('Content-Type', 'application/x-www-form-urlencoded');
    req.onreadystatechange = function () {
        var text, doc, env, status, errMsg, catchMsg;
        if (req.readyState !== 4) return;
        fnOnProcessEnd();
        if (req.status !== 200) { FnAjaxMsg('The server did not answer (' + req.status + ' ' + req.statusText + ').'); return; }
        doc = new DOMParser().parseFromString(req.responseText, 'text/xml');
        text = doc.documentElement ? doc.documentElement.textContent : '';
        doc = new DOMParser().parseFromString('<R>' + text + '</R>', 'text/xml');
        if (doc.getElementsByTagName('parsererror').length > 0) { FnAjaxMsg('The server answer could not be read.'); return; }
        catchMsg = FnXmlChild(doc.documentElement, 'CatchMsg', false);
        if (catchMsg) { FnAjaxMsg('<ERRMSG><Validations>' + FnXmlEsc(catchMsg.textContent) + '</Validations></ERRMSG>'); return; }
        env = FnXmlChild(doc.documentElement, 'TTMSG', false);
        status = (FnXmlChild(doc.documentElement, 'ErrStatus', false) || { textContent: '' }).textContent;
        if (!env) { FnAjaxMsg('The server answer could not be read.'); return; }
        env = new DOMParser().parseFromString(new XMLSerializer().serializeToString(env), 'text/xml');
        errMsg = FnXmlChild(env.documentElement, 'ERRMSG', false);
        if (status !== '-1') {
            FnAjaxMsg(errMsg && FnMsgLines(new XMLSerializer().serializeToString(errMsg)).length > 0
                ? new XMLSerializer().serializeToString(errMsg) : 'The request failed (' + status + ').');
            return;
        }
        if (errMsg && FnMsgLines(new XMLSerializer().serializeToString(errMsg)).length > 0) {
            FnAjaxMsg(new XMLSerializer().serializeToString(errMsg));
        }
        done(status, env);
    };
    req.send('XMLString=' + encodeURIComponent(xml) + '&ctrlname=' + encodeURIComponent(ctrlName)
        + '&eventname=' + encodeURIComponent(eventName) + '&AllowOverride=false');
}

/* ---------------------------------------------------------------- business-activity screen */

var TTBOId = 'TTBCSHBusnsAct', TTDenId = 'DENCSHDenmDetl';

/* The rows of the business options take the currency chosen in CBOCyID. */
function FnBASyncCy() {
    var div = FnEl(TTBOId);
    if (div && FnEl('CBOCyID')) div.setAttribute('data-cy', FnSelVal('CBOCyID'));
}

/* Adds the rows of the business options to the grid (btnAddToGRDOprtnDet). */
function FnGridAdd(gridId) {
    var batch = FnBABatch(TTBOId), xml = FnBAEnvelope(gridId, batch);
    if (xml === null) { FnAjaxMsg('The screen is not ready; open it again.'); return; }
    FnCallUIEvent(xml, 'btnAddToGRDOprtnDet', 'ServerClick', function (status, env) {
        var boxml = FnVal('HDNBOXML');
        FnSetVal('HDNOprtnDetl', FnEnvGet(env, 'TBLCONTROL', 'OprtnDet_GrdXml'));
        gridSetXml(gridId, FnVal('HDNOprtnDetl'));
        FnSetVal('HDNBOXML', (FnVal('HDNUpdFlag') === 'Y' || boxml === '') ? batch : boxml + '|' + batch);
        FnSetDenomCtrl(TTDenId, FnEnvGet(env, 'TBLCONTROL', 'DENCtrl'), FnEnvGet(env, 'TBLCONTROL', 'CSHDenmDetl_DenomDet'));
        FnSetVal(TTBOId + '_HdnXML', '');
        FnBORender(TTBOId);
        if (FnEl('DivGRDOprtnDet')) FnEl('DivGRDOprtnDet').style.display = '';
    });
}

/* Fills the business options with the batch of the selected grid row (BTNBOFill). */
function FnBOFill(gridId) {
    var xml = FnBAEnvelope(gridId, FnVal(TTBOId + '_HdnXML'));
    if (xml === null) { FnAjaxMsg('The screen is not ready; open it again.'); return; }
    FnCallUIEvent(xml, 'BTNBOFill', 'onclick', function (status, env) {
        var rows = gridRows(FnEnvGet(env, 'TBLCONTROL', 'BOXML')), out = [], i, k;
        for (i = 0; i < rows.length; i++) {
            out.push({ tag: 'Table', cols: [] });
            for (k in rows[i]) out[i].cols.push([k, rows[i][k]]);
        }
        FnSetVal(TTBOId + '_HdnXML', FnBOXml(out));
        FnBORender(TTBOId);
    });
}

/* The operation changed: the business options get the operation's GL-head inputs
   (TBLCONTROL.BODynCtrlXML), its GL heads (BODynXML) and its option (BOGrdXML). */
function FnOprChange(then) {
    var xml = FnBAEnvelope('GRDOprtnDet', ''), div = FnEl(TTBOId);
    if (xml === null || !div || FnVal('TXTOprID') === '') return;
    FnCallUIEvent(xml, 'TXTOprID', 'onchange', function (status, env) {
        var dyn = FnEnvGet(env, 'TBLCONTROL', 'BODynCtrlXML'), fetch = FnEnvGet(env, 'TBLCONTROL', 'BODynXML').split(':');
        var opt = new DOMParser().parseFromString(FnEnvGet(env, 'TBLCONTROL', 'BOGrdXML') || '<x/>', 'text/xml').getElementsByTagName('Option');
        var tbl = FnEl(TTBOId + '_CtrlTable'), tmp, rows, i, heads = [], f, inputs, dis, before;
        if (FnEnvGet(env, 'CSH_tInstLdgrHdr', 'DOprID') !== '') FnSetVal('DTXTOprID', FnEnvGet(env, 'CSH_tInstLdgrHdr', 'DOprID'));
        if (FnEnvGet(env, 'TBLCONTROL', 'OprtnName') !== '') FnSetVal('HDNOprtnName', FnEnvGet(env, 'TBLCONTROL', 'OprtnName'));
        FnSelSet('CBOCVType', FnEnvGet(env, 'CSH_tInstLdgrHdr', 'CVType'));
        if (FnEnvGet(env, 'TBLCONTROL', 'IsDenmReq') !== '') {
            FnSetVal('HdnIsDenmReq', FnEnvGet(env, 'TBLCONTROL', 'IsDenmReq'));
            div.setAttribute('data-denreq', FnEnvGet(env, 'TBLCONTROL', 'IsDenmReq'));
        }
        if (dyn !== '' && tbl) {
            for (i = 0; i < fetch.length; i++) {
                f = fetch[i].split('.');
                if (f.length === 2 && f[1] !== 'TxnAmount') heads.push(f[1]);
            }
            dis = FnEl(TTBOId + '_BtnAdd') ? FnEl(TTBOId + '_BtnAdd').disabled : false;
            rows = tbl.getElementsByTagName('tr');
            for (i = rows.length - 1; i >= 0; i--) if (/_TR\d+$/.test(rows[i].id)) rows[i].parentNode.removeChild(rows[i]);
            before = tbl.getElementsByTagName('tr')[0];
            tmp = document.createElement('div');
            tmp.innerHTML = dyn;
            rows = tmp.getElementsByTagName('tr');
            while (rows.length > 0) {
                inputs = rows[0].getElementsByTagName('input');
                for (i = 0; i < inputs.length; i++) {
                    inputs[i].setAttribute('data-head', inputs[i].id.replace(TTBOId + '_TXT', ''));
                    inputs[i].removeAttribute('name');
                    inputs[i].disabled = dis;
                    inputs[i].setAttribute('oninput', "fnNumonly(this,'N',event);FnBOCalcRow('" + TTBOId + "');");
                }
                if (before) before.parentNode.insertBefore(rows[0], before); else tbl.appendChild(rows[0]);
            }
            tbl.style.display = '';
            div.setAttribute('data-heads', heads.join(','));
            if (opt.length > 0) div.setAttribute('data-option', opt[0].textContent);
            FnSetVal(TTBOId + '_HdnXML', '');
            FnSetVal(TTBOId + '_TXTTxnAmount', '');
            FnBORender(TTBOId);
        }
        if (then) then();
    });
}

/* Selects a value of a list when the list has it. */
function FnSelSet(id, value) {
    var el = FnEl(id), i;
    if (!el || value === '') return;
    for (i = 0; i < el.options.length; i++) if (el.options[i].value === value) { el.selectedIndex = i; return; }
}

/* The account changed: its name (DAcctID), product (PrdID) and customer (CusID) from the business layer. */
function FnAcctChange() {
    var xml = FnBAEnvelope('GRDOprtnDet', '');
    if (xml === null || FnVal('TXTAcctID') === '') return;
    FnCallUIEvent(xml, 'TXTAcctID', 'onchange', function (status, env) {
        FnSetVal('DTXTAcctID', FnEnvGet(env, 'CSH_tInstLdgrHdr', 'DAcctID'));
        FnSetVal('HDNPrdID', FnEnvGet(env, 'CSH_tInstLdgrHdr', 'PrdID'));
        FnSetVal('HdnCusID', FnEnvGet(env, 'TBLCONTROL', 'CusID'));
    });
}

document.addEventListener('DOMContentLoaded', function () {
    var boxes = document.querySelectorAll('div.TTGrid'), i;
    for (i = 0; i < boxes.length; i++) if (!TTGrids[boxes[i].id]) gridRender(boxes[i].id);
    FnBASyncCy();
    if (FnEl('CBOCyID')) FnEl('CBOCyID').addEventListener('change', FnBASyncCy);
});
