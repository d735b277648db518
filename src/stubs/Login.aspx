<%@ Page Language="C#" AutoEventWireup="false" Inherits="stubs_Login" %>
<%-- A stand-in for the hospital's sign-in service: it signs in any user name, with no password. --%>
<!DOCTYPE html>
<html>
<body>
    <form method="post">
        User name <input type="text" name="UserName" /> <input type="submit" value="Sign in" />
    </form>
</body>
</html>
