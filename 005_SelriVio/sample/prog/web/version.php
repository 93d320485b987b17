<?php
$kassa_ver_int = 1767225600;
