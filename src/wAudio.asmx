<%@ WebService Language="VB" CodeBehind="wAudio.asmx.vb" Class="wAudio" %>
