// Client script of the ALM pages: the functions that the pages' startup scripts call.
// A toolbar letter goes into ToolTxt and posts through btnToolHidden (G, H and U through
// btnGHUHidden); a message box writes its answer into HdnErrMsgvalue and posts btnHdnErrMsg.

function $e(id) { return document.getElementById(id); }

function fnPostBtn(id) {
    fnOnProcessStart();
    $e(id).click();
}

function fnOnProcessStart() { document.body.style.cursor = 'wait'; }

function fnOnProcessEnd() { document.body.style.cursor = 'default'; }

function FnLinkUp(url) { window.location.href = url; }

function FnSessionEnded() {
    alert('Your session has ended. Please sign in again.');
    FnLinkUp('/UI_login.aspx');
}

// Runs a task the OM names, where the page defines a function of that name.
function FnExecuteTasks(task) {
    if (typeof window[task] == 'function') window[task]();
}

// Applies one TBLOMTASK row to a control: "N" disables or hides, "Y" makes read-only,
// hides the table row or clears the value.
function FnTaskGroupsProp(ctl, enable, visible, readOnly, rowHide, clear) {
    var el = $e(ctl), row;
    if (!el) return;
    if (enable) el.disabled = enable.toUpperCase() == 'N';
    if (visible) el.style.display = visible.toUpperCase() == 'N' ? 'none' : '';
    if (readOnly) el.readOnly = readOnly.toUpperCase() == 'Y';
    if (rowHide) {
        for (row = el; row && row.tagName != 'TR'; row = row.parentNode);
        if (row) row.style.display = rowHide.toUpperCase() == 'Y' ? 'none' : '';
    }
    if (clear && clear.toUpperCase() == 'Y') el.value = '';
}

// Shows the MSGVALUE of an ERRMSG message; "yesno" asks and answers Y or N, else OK answers 1.
function FnDispMsg(xml, a, b, btnType, title, modal, defEvent, btnSet, dynMsg) {
    var doc = new DOMParser().parseFromString(xml, 'text/xml');
    var node = doc.getElementsByTagName('MSGVALUE')[0];
    var text = (node ? node.textContent : xml) + (dynMsg ? '\n' + dynMsg : '');
    var msg = $e('divMsg');
    if (msg) msg.textContent = text;
    if (btnType == 'yesno') $e('HdnErrMsgvalue').value = confirm(text) ? 'Y' : 'N';
    else { alert(text); $e('HdnErrMsgvalue').value = '1'; }
    fnPostBtn('btnHdnErrMsg');
}

// Adds a row to a grid from its entry controls ("Column:ControlId,..."): the row goes into
// the grid's hidden field (<GRID><ROW>..</ROW></GRID>), which posts back, and into its table.
function fnAddToGrid(grid, cols) {
    var fld = document.getElementsByName(grid)[0], table = $e(grid), pairs = cols.split(','), i, p, el, col, tr;
    var doc = new DOMParser().parseFromString(fld.value || '<GRID/>', 'text/xml');
    var row = doc.createElement('ROW');
    if (table.rows.length == 0) {
        tr = table.insertRow(-1);
        for (i = 0; i < pairs.length; i++) tr.appendChild(document.createElement('th')).textContent = pairs[i].split(':')[0];
    }
    tr = table.insertRow(-1);
    for (i = 0; i < pairs.length; i++) {
        p = pairs[i].split(':');
        el = $e(p[1]);
        col = doc.createElement(p[0]);
        col.textContent = el.value;
        row.appendChild(col);
        tr.insertCell(-1).textContent = el.value;
        el.value = '';
    }
    doc.documentElement.appendChild(row);
    fld.value = new XMLSerializer().serializeToString(doc);
}

function FnAfterTBaction(scrType) {
    objTB.Build(scrType);
    objTB.fnChangeTBBtn(scrType);
}

// The toolbar: one button a letter; the current action (ToolTxt) is shown pressed.
var objTB = {
    letters: [['N', 'New'], ['M', 'Modify'], ['V', 'View'], ['D', 'Delete'], ['F', 'Draft'],
              ['C', 'Confirm'], ['A', 'Approve'], ['R', 'Reject'], ['E', 'Execute'], ['P', 'Print'],
              ['G', 'Get Draft'], ['H', 'History'], ['U', 'Unauthorised'], ['L', 'Clear'], ['Z', 'Cancel']],
    built: false,
    Build: function (scrType) {
        var bar = $e('divToolBar'), i, btn;
        if (!bar) return;
        bar.innerHTML = '';
        for (i = 0; i < this.letters.length; i++) {
            btn = document.createElement('input');
            btn.type = 'button';
            btn.id = 'TB' + this.letters[i][0];
            btn.value = this.letters[i][1];
            btn.onclick = new Function("objTB.Click('" + this.letters[i][0] + "')");
            bar.appendChild(btn);
        }
        this.built = true;
    },
    fnChangeTBBtn: function (scrType) {
        var cur = $e('ToolTxt').value, i, btn;
        for (i = 0; i < this.letters.length; i++) {
            btn = $e('TB' + this.letters[i][0]);
            if (btn) btn.className = this.letters[i][0] == cur ? 'tbactive' : '';
        }
    },
    Click: function (letter) {
        $e('PrevToolTxt').value = $e('ToolTxt').value;
        $e('ToolTxt').value = letter;
        $e('HdnErrMsgvalue').value = '';
        fnPostBtn('GHU'.indexOf(letter) >= 0 ? 'btnGHUHidden' : 'btnToolHidden');
    }
};

window.addEventListener('load', function () {
    if (!objTB.built) FnAfterTBaction($e('HdnScrType') ? $e('HdnScrType').value : 'N');
});
