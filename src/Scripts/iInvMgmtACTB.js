// Client side of iControls.AdvAutoCompleteTextBox: a suggestion list under the text box; the chosen row's key
// goes to the hidden field. o: {tb, hf, pb, css:{none, sel, item, hover}, extra, query}.
// o.query(arg, done) asks the server (arg = typed text, or "=" + text for an exact match) and calls
// done('{"rows":[{"d":display,"k":key}]}').
function iACTB(o) {
    var me = this, tb = document.getElementById(o.tb), hf = document.getElementById(o.hf), list = null, rows = [], sel = -1, timer = null, last = tb.value;
    me.AddNewBtn = null;
    me.ViewBtn = null;
    me.GetValue = function () { return hf.value; };
    function state() {
        tb.className = hf.value ? (o.css.sel || '') : (tb.value ? (o.css.none || '') : '');
        if (me.ViewBtn) me.ViewBtn.style.display = hf.value ? '' : 'none';
    }
    function post() { if (o.pb) document.getElementById(o.pb).click(); }
    function hide() { if (list) list.style.display = 'none'; sel = -1; }
    function mark(n) {
        for (var i = 0; i < list.childNodes.length; i++) list.childNodes[i].className = (i == n ? o.css.hover : o.css.item) || '';
        sel = n;
    }
    function choose(n) {
        var r = rows[n];
        hide();
        if (r.extra) { if (me.AddNewBtn) me.AddNewBtn.click(); return; }
        var changed = hf.value != r.k;
        tb.value = last = r.d;
        hf.value = r.k;
        state();
        if (changed) post();
    }
    function show(json) {
        try { rows = JSON.parse(json).rows || []; } catch (e) { rows = []; }
        if (o.extra) rows.push({ d: o.extra, extra: true });
        if (!list) {
            list = document.createElement('div');
            list.style.cssText = 'position:absolute;z-index:1000;background:#fff;border:1px solid #999;cursor:pointer';
            tb.parentNode.insertBefore(list, tb.nextSibling);
        }
        list.innerHTML = '';
        if (!rows.length) { hide(); return; }
        for (var i = 0; i < rows.length; i++) {
            var d = document.createElement('div');
            d.className = o.css.item || '';
            if (rows[i].extra) d.innerHTML = rows[i].d; else d.appendChild(document.createTextNode(rows[i].d));
            d.onmousedown = (function (n) { return function () { choose(n); return false; }; })(i);
            d.onmouseover = (function (n) { return function () { mark(n); }; })(i);
            list.appendChild(d);
        }
        list.style.left = tb.offsetLeft + 'px';
        list.style.top = (tb.offsetTop + tb.offsetHeight) + 'px';
        list.style.minWidth = tb.offsetWidth + 'px';
        list.style.display = '';
        sel = -1;
    }
    tb.onkeydown = function (e) {
        var k = (e || window.event).keyCode;
        if (!list || list.style.display == 'none') return true;
        if (k == 40) { mark(Math.min(sel + 1, rows.length - 1)); return false; }
        if (k == 38) { mark(Math.max(sel - 1, 0)); return false; }
        if (k == 13 && sel >= 0) { choose(sel); return false; }
        if (k == 27) { hide(); return false; }
        return true;
    };
    tb.onkeyup = function () {
        if (tb.value == last) return;
        last = tb.value;
        hf.value = '';
        state();
        clearTimeout(timer);
        if (!tb.value) { hide(); return; }
        timer = setTimeout(function () { var q = tb.value; o.query(q, function (json) { if (q == tb.value) show(json); }); }, 250);
    };
    tb.onblur = function () {
        setTimeout(hide, 200);
        if (tb.value && !hf.value) o.query('=' + tb.value, function (json) {
            try { var r = JSON.parse(json).rows; if (r.length && !hf.value) { hf.value = r[0].k; state(); post(); } } catch (e) { }
        });
    };
    state();
}
