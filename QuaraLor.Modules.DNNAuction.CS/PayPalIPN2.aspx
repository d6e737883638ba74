<%@ Page Language="C#" AutoEventWireup="false" Inherits="QuaraLor.Modules.DNNAuction.PayPalIPN2" %>
