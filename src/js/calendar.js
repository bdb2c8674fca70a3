// Client functions of eLeaveCalendarHR.aspx.

// InitializeCalendar(month0, year, csv): draws the month (month0 0-11) with one event per leave.
// csv holds groups of five values, start,end,name,bgColor,textColor, each followed by a comma;
// start and end are the leave's first and last day.
function InitializeCalendar(month0, year, csv) {
    var el = document.getElementById('calendar');
    if (!el) return;
    calendarDrawn = true;
    try { sessionStorage.setItem('eLeaveCalendar', JSON.stringify([month0, year, csv])); } catch (e) { }
    var parts = (csv || '').split(','), events = [];
    for (var i = 0; i + 4 < parts.length; i += 5) {
        var last = new Date(parts[i + 1] + 'T00:00:00');
        last.setDate(last.getDate() + 1);   // the calendar's end is exclusive
        events.push({
            title: parts[i + 2], start: parts[i], end: isNaN(last) ? parts[i + 1] : toIsoDate(last), allDay: true,
            backgroundColor: parts[i + 3], borderColor: parts[i + 3], textColor: parts[i + 4]
        });
    }
    var calendar = new FullCalendar.Calendar(el, {
        initialView: 'dayGridMonth',
        initialDate: new Date(year, month0, 1),
        headerToolbar: { left: '', center: 'title', right: '' },
        height: 'auto',
        dayMaxEvents: false,
        events: events
    });
    calendar.render();
}

// The server draws the calendar on the first visit and on Go only: other postbacks (the report's)
// show again what this tab showed last.
var calendarDrawn = false;
document.addEventListener('DOMContentLoaded', function () {
    var last = null;
    try { last = JSON.parse(sessionStorage.getItem('eLeaveCalendar')); } catch (e) { }
    if (!calendarDrawn && last) InitializeCalendar(last[0], last[1], last[2]);
});

function toIsoDate(d) {
    function two(n) { return (n < 10 ? '0' : '') + n; }
    return d.getFullYear() + '-' + two(d.getMonth() + 1) + '-' + two(d.getDate());
}

// Checks all check boxes in the container, or clears them all when all are checked.
function toggleChecks(containerId) {
    var boxes = $('[id$="' + containerId + '"] input[type=checkbox]');
    boxes.prop('checked', boxes.filter(':checked').length < boxes.length);
    return false;
}
