// Cookie notice: reads the consent cookie, and sets it when the visitor presses continue.
var psCookieNoticeTimer;

function psGetCookie(name) {
    var parts = document.cookie.split(';');
    for (var i = 0; i < parts.length; i++) {
        var part = jQuery.trim(parts[i]);
        if (part.indexOf(name + '=') == 0) return decodeURIComponent(part.substring(name.length + 1));
    }
    return null;
}

// Cookie type 1 keeps the consent for the browser session; any other type for a year.
function psConfirmCookies(button, cookieType) {
    var expires = '';
    if (cookieType != 1) {
        var date = new Date();
        date.setFullYear(date.getFullYear() + 1);
        expires = '; expires=' + date.toUTCString();
    }
    document.cookie = 'psConfirmCookies=true' + expires + '; path=/';
    clearTimeout(psCookieNoticeTimer);
    if (jQuery.modal) jQuery.modal.close();
    jQuery(button).closest('.psCookieNotice').hide();
    return false;
}
