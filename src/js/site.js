// Client functions that the server code of every page emits.

// SendAlertJS(title, message, icon): the pages' message box (icon: success, warning, error, info).
function SendAlertJS(title, msg, icon) {
    Swal.fire({ title: title, html: msg, icon: icon || 'warning' });
}

// SaveToDisk(url): opens an attachment.
function SaveToDisk(url) {
    window.open(url, '_blank');
}
