function showCookieNotice(){jQuery('#[noticeContainerID]').appendTo('#psCookieSliderConTop').slideDown('slow');}
