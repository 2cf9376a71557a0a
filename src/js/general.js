// Client functions the catalogue pages call.
function confirmar(mensaje) { return window.confirm(mensaje); }

function pulsaNumero(evento, id, decimales, negativos, separador) {
    var e = evento || window.event, k = e.which || e.keyCode, c = String.fromCharCode(k);
    if (k < 32 || e.ctrlKey || e.metaKey) return true;
    if (c >= '0' && c <= '9') return true;
    var v = (document.getElementById(id) || {}).value || '';
    if (decimales && c === (separador || '.') && v.indexOf(c) < 0) return true;
    if (negativos && c === '-' && v.indexOf('-') < 0) return true;
    if (e.preventDefault) e.preventDefault();
    return false;
}

function habilitarTodos(casilla, idGrilla, filas) {
    var t = document.getElementById(idGrilla); if (!t) return;
    var cs = t.getElementsByTagName('input');
    for (var i = 0; i < cs.length; i++)
        if (cs[i].type === 'checkbox' && cs[i] !== casilla) cs[i].checked = casilla.checked;
}

function popup_ventanaNuevo(tabla, tipo, a, b, extra) {
    window.open('../../forms/general/ventana.aspx?tbl=' + tabla + '&t=' + tipo + (extra || ''));
}
