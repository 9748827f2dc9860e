// The calendar page's own script: the functions the scripts written by WFCalendario.aspx.vb call
// (views, the mini calendar, the header bar's date selectors, the modal layers).

// fullCalendar 2.x writes self-closing tags such as <div class="fc-bg"/>; jQuery 3.5+ no longer
// expands them, which nests its event elements. This is the prefilter jQuery's upgrade guide gives back.
jQuery.htmlPrefilter = function (html) {
    return html.replace(/<(?!area|br|col|embed|hr|img|input|link|meta|param)(([a-z][^\/\0>\x20\t\r\n\f]*)[^>]*)\/>/gi, '<$1></$2>');
};

function idCalendario() { return document.getElementById('HiddenFieldCalendario').value; }

// The fullCalendar of the page, or null before the first load.
function fullcalendar_() { var c = $('#DivFullCalendar'); return c.data('fullCalendar') ? c : null; }
function fullcalendar_getView() { var c = fullcalendar_(); return c ? c.fullCalendar('getView').name : ''; }
// The day of the month shown, as the server takes it.
function fullcalendar_getDate() { var c = fullcalendar_(); return c ? c.fullCalendar('getDate').date() : ''; }
function fullcalendar_getMonth() { var c = fullcalendar_(); return c ? c.fullCalendar('getDate').month() : -1; }

function isYearView() { return document.getElementById('DivCalendarioAnual').style.display != 'none'; }

// The year view takes the place of the full and mini calendars with twelve months of the year in the header.
function YearView(ver) {
    var anual = document.getElementById('DivCalendarioAnual');
    if (ver) {
        var c = fullcalendar_();
        var y = parseInt($('#CalendarioCabeceraTituloANIO').val(), 10) || (c ? c.fullCalendar('getDate').year() : new Date().getFullYear());
        var r = WFCalendario.Shrd_CargaryearView(idCalendario(), y);
        if (!r.value) return;
        anual.innerHTML = r.value[0];
        anual.style.display = '';
        DivFullCalendar.style.display = 'none';
        DivCalendarioMini.style.display = 'none';
        SelectedView(document.getElementById('CalendarioCabeceraVista_Year'));
    } else if (isYearView()) {
        anual.style.display = 'none';
        DivFullCalendar.style.display = '';
        DivCalendarioMini.style.display = '';
        if (fullcalendar_()) fullcalendar_().fullCalendar('render');
        // The filters may have changed in the year view: the calendar is loaded again with the date
        // and the view shown once the caller has chosen it (the header's buttons change the view
        // after this), unless the caller is itself loading it and has emptied the calendar.
        setTimeout(function () {
            var c = fullcalendar_();
            if (c && $('#DivFullCalendar').children().length)
                WFCalendario_call_Shrd_CargarCalendario(idCalendario(), parseInt(c.fullCalendar('getDate').format('YYYYMMDD'), 10), fullcalendar_getView(), fullcalendar_getDate());
        }, 0);
    }
}

// Marks in the mini calendar the week or the day shown (cells td#cMiniDAYyyyyMMdd in rows tr#cMiniWEEKn).
function fSelectTable(aFecha, view) {
    var c = fullcalendar_();
    if (aFecha === undefined) {
        if (!c) return;
        aFecha = c.fullCalendar('getDate').format('YYYYMMDD');
        view = fullcalendar_getView();
    }
    $('#DivCalendarioMini .PWSeleccionado').removeClass('PWSeleccionado');
    var dia = $('#DivCalendarioMini #cMiniDAY' + aFecha);
    if (/Week$/.test(view)) dia.closest('tr').addClass('PWSeleccionado');
    else if (/Day$/.test(view)) dia.addClass('PWSeleccionado');
}

function SelectDiaCalendarioMini(y, m, d, view) {
    WFCalendario_call_Shrd_CargarCalendario(idCalendario(), y * 10000 + m * 100 + d, view, d);
}

// The header's month and year selectors.
function Carga_Fecha(a) {
    var y = parseInt($('#CalendarioCabeceraTituloANIO').val(), 10), m = parseInt($('#CalendarioCabeceraTituloMES').val(), 10);
    if (!(y > 0 && y < 10000)) return;
    if (isYearView()) { YearView(true); return; }
    WFCalendario_call_Shrd_CargarCalendario(idCalendario(), y * 10000 + m * 100 + 1, fullcalendar_getView() || 'month', 1);
}

function SelectedView(elemento) {
    $('#CalendarioCabeceraVistas .active').removeClass('active');
    $(elemento).addClass('active');
    fSelectTable();
}

// The server keeps the last view and date (dd/MM/yyyy), so that the page comes back to them after a postback.
function GuardarVistaYFecha() {
    var c = fullcalendar_();
    if (c) WFCalendario.Shrd_Act(idCalendario(), c.fullCalendar('getDate').format('DD/MM/YYYY'), fullcalendar_getView());
}

// Centres the modal layer in the window.
function AjustarCapas() {
    var modal = document.getElementById('DivCapaModal');
    if (!modal || modal.style.display == 'none') return;
    modal.style.left = Math.max(0, (window.innerWidth - modal.offsetWidth) / 2) + 'px';
    modal.style.top = Math.max(0, (window.innerHeight - modal.offsetHeight) / 3) + 'px';
}

$(document).on('submit', 'form', GuardarVistaYFecha);
$(window).on('resize', AjustarCapas);
