function showCookieNotice(){jQuery('#[noticeContainerID]').slideDown('slow');}
