Option Explicit On

Imports Sfm800ToolsCommon
Imports System.Data.SqlClient
Imports Sfm800DbStructure
Imports System.Environment
