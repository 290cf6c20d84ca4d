<%@ Page Language="VB" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head>
    <title>Autoprovisioning - Session</title>
    <style>
        body { font-family: Arial, sans-serif; font-size: 13px; background: #f0f0f0; }
        .error { width: 320px; margin: 80px auto; padding: 20px; background: #fff; border: 1px solid #ccc; }
    </style>
</head>
<body>
    <div class="error">
        <h2>Session</h2>
        <p>Your session is missing or has expired. Please log in again.</p>
        <p><a href="login.aspx">Login</a></p>
    </div>
</body>
</html>
