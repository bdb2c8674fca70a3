// Client functions of the leave-filing page (eLeaveFiling.aspx) that its server code emits or its markup calls.

// The chosen attachment is uploaded at once (fleUpload's onchange).
function UploadFile(input) {
    if (input.files && input.files.length > 0) {
        document.getElementById('btnFileUpload').click();
    }
}

// Shows the "Remove" link when an attachment name is shown.
function showbtnRemove() {
    var name = document.getElementById('lblFileUploaded');
    var link = document.getElementById('cmdRemoveAttachment');
    if (name && link) link.style.display = $.trim($(name).text()) !== '' ? 'inline' : 'none';
}

// Forgets the chosen attachment in the browser.
function removeAttachment() {
    var f = document.getElementById('fleUpload');
    if (f) f.value = '';
    showbtnRemove();
}

// Shows the attachment section once a leave type is chosen.
function ShowHideAttach(leaveType) {
    var d = document.getElementById('dvAttach');
    if (d) d.style.display = $.trim(leaveType || '') !== '' ? '' : 'none';
}

// Shows a filed attachment in the viewer popup.
function GetPDFFile(path) {
    var frame = document.getElementById('frmViewFile');
    if (frame) frame.src = path;
    var name = document.getElementById('lblFileName');
    if (name) name.innerText = path.substring(path.lastIndexOf('/') + 1);
}

// Signature pad: the drawing goes to the hidden byteImgSignature as bare base64 PNG.
var signaturePad = null;

// A signature drawn before a postback stays in the hidden field until it is cleared.
function saveSignature() {
    var hidden = document.getElementById('byteImgSignature');
    if (hidden && signaturePad && !signaturePad.isEmpty()) hidden.value = signaturePad.toDataURL('image/png').split(',')[1];
}

function clearSignature() {
    if (signaturePad) signaturePad.clear();
    var hidden = document.getElementById('byteImgSignature');
    if (hidden) hidden.value = '';
}

function initSignature() {
    var canvas = document.getElementById('sigCanvas');
    if (!canvas || typeof SignaturePad === 'undefined') return;
    var ratio = Math.max(window.devicePixelRatio || 1, 1);
    var data = signaturePad && !signaturePad.isEmpty() ? signaturePad.toData() : null;
    canvas.width = canvas.offsetWidth * ratio;
    canvas.height = canvas.offsetHeight * ratio;
    canvas.getContext('2d').scale(ratio, ratio);
    if (!signaturePad) {
        signaturePad = new SignaturePad(canvas, { backgroundColor: 'rgb(255,255,255)' });
        signaturePad.addEventListener('endStroke', saveSignature);
    } else {
        signaturePad.clear();
        if (data) signaturePad.fromData(data);
    }
}

function prepareSubmit() {
    saveSignature();
    return true;
}

$(function () {
    // The canvas has no size while its modal is hidden: size it when the modal opens.
    $('#modFileLeave').on('shown.bs.modal', initSignature);
    if ($('#modFileLeave').is(':visible')) initSignature();
});
