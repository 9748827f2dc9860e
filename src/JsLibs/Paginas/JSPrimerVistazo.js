// The first-look page: the tree drawn by cContructorDeArbolParaPrimerVistazo, the bar that shows
// and hides it ("lateral" layout) and the tree's scroll, kept across postbacks.

// A click on a node's name: the server selects it (Button_Seleccionar_Click).
function PV_Seleccionar(clave) {
    document.getElementById('HiddenSelected').value = clave;
    document.getElementById('HiddenSelector').click();
    return false;
}

// Opens or closes a folder here, and notes it for the server, which keeps it for the next requests.
function PV_Conmutar(conmutador, clave) {
    var nodo = conmutador.parentNode;
    var cerrado = nodo.classList.toggle('PWArbolCerrado');
    document.getElementById('ArbolExpansion').value += clave + ':' + (cerrado ? '0' : '1') + ';';
}

function PV_ArbolVisible(visible) {
    document.getElementById('TDTreeView').style.display = visible ? '' : 'none';
    var simbolo = document.getElementById('SpanSimboloExpand');
    if (typeof f_primervistazo_get_icono_back === 'function') {
        simbolo.style.backgroundImage = "url('" + (visible ? f_primervistazo_get_icono_back() : f_primervistazo_get_icono_go()) + "')";
    }
}

function PV_MostrarOcultarArbol() {
    PV_ArbolVisible(document.getElementById('TDTreeView').style.display === 'none');
}

// Called on load once a leaf is chosen when CONFIG_OCULTAR_ARBOL_AL_SELECCIONAR is set.
function OcultarArbolSiempre() {
    PV_ArbolVisible(false);
}

// With CONFIG_TREEVIEW_SCROLL the tree comes back at the scroll it had before the postback.
$(document).ready(function () {
    var modo = document.getElementById('INFO_TREEVIEW_SCROLL_MODE');
    var posicion = document.getElementById('INFO_SCROLL_POSITION');
    var arbol = document.getElementById('DivArbol');
    if (!modo || !arbol || modo.value !== '1') return;
    arbol.scrollTop = parseInt(posicion.value, 10) || 0;
    $(arbol).on('scroll', function () { posicion.value = arbol.scrollTop; });
});
